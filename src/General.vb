Module General

    ''' <summary>
    ''' Names the card issuer from the leading digits and checks the length allowed for that issuer;
    ''' any problem goes into uError.Message and is shown in one dialog near the end.
    ''' </summary>
    Public Sub Credit_card_number_check(ByVal tCredit_card_number As String)
        Stop

        Dim tCard_number_check_return As String = Nothing
        Dim tCheck_collection_return As Boolean = True ' each rejecting branch below sets it False
        Dim tCredit_card_issuer_identification As String = Nothing
        Dim tCredit_card_issuer_identification_number As String = Nothing
        Dim tCredit_card_digit As String = Nothing
        Dim tCreditCardType(5) As String
        Dim tReturnCode As Short = 0 ' -1 signifies that the number failed the validation process

        ' An empty number or "0" means none was supplied, so the user is asked for one.
        If tCredit_card_number = "" Or tCredit_card_number = "0" Then
            tCredit_card_number = Inputbox_LIS("Enter the credit card number.", "", frmMain.tabControl_main, udtDialogue_position.Top_left)
        End If
        ' The number, passed in or typed at the prompt, is copied here, and the digit test below
        ' reads this copy.
        tCard_number_check_return = tCredit_card_number

        ' Val reads leading digits only, so text starting with a letter counts as zero.
        If Val(tCard_number_check_return) = 0 Then
            '    No digits
            '    Add a note in the Shared area
            tCheck_collection_return = False
        Else
            '    There were some digits
            tCredit_card_issuer_identification = Mid(tCredit_card_number, 1, 6)
            ' The first six characters are the issuer identification, the part from the seventh
            ' character on is the rest of the number, and the last character is the check digit.
            tCredit_card_issuer_identification_number = Mid(tCredit_card_number, 7, Len(tCredit_card_number) - 1)
            tCredit_card_digit = Mid(tCredit_card_number, Len(tCredit_card_number), 1)

            ' Select Case True takes the first Case that is true, so specific prefixes must stay
            ' above broad ones: 4903 is Maestro only because it comes before the "4" Visa case,
            ' and 5020 only because it comes before the 51 to 55 MasterCard and "5" cases.
            Select Case True
                Case Mid(tCredit_card_issuer_identification, 1, 4) = "1800" Or Mid(tCredit_card_issuer_identification, 1, 4) = "2131"
                    '    Note: The first number of all JCB card numbers is 2*** (**** is the last four digits of the card number)
                    '    JCB Credit Card Identification Check (Japan Credit Bureau)
                    If Len(tCredit_card_number) = 15 Then
                        '        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 15 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "JCB"

                ' Rejected at any length.
                Case Val(Mid(tCredit_card_issuer_identification, 1, 4)) = 2014 Or Val(Mid(tCredit_card_issuer_identification, 1, 4)) = 2149
                    '    Diners' Club enRoute Card - NOTE: This card is no longer a valid card
                    uError.Message = "The Diners' Club enRoute Credit Card is no longer an active valid card."
                    '    Cannot do a Luhn check
                    tCheck_collection_return = False
                    '    No information could be found from the 40+ sources researched
                    tCreditCardType(0) = "Diners' Club enRoute"

                ' Three-digit range 300 to 305 inclusive; 306 goes on to the later cases.
                Case Val(Mid(tCredit_card_issuer_identification, 1, 3)) >= 300 And Val(Mid(tCredit_card_issuer_identification, 1, 3)) <= 305
                    '    Diners' Club Carte Blanche Card
                    If Len(tCredit_card_number) = 14 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 14 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Diners' Club Carte Blanche"

                ' Prefix 35 needs 16 digits, while the 1800 and 2131 prefixes above need 15.
                Case Val(Mid(tCredit_card_issuer_identification, 1, 2)) = 35
                    '    Note: First digit of all JCB card numbers is 2*** (**** is the last four digits of the card number)
                    '    JCB Credit Card Identification Check (Japan Credit Bureau)
                    If Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "JCB"

                Case Val(Mid(tCredit_card_issuer_identification, 1, 2)) = 34 Or Val(Mid(tCredit_card_issuer_identification, 1, 2)) = 37
                    '    American Express Credit Card
                    If Len(tCredit_card_number) = 15 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 15 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "American Express"

                Case Val(Mid(tCredit_card_issuer_identification, 1, 2)) = 36 Or Val(Mid(tCredit_card_issuer_identification, 1, 2)) = 38
                    '    Diners' Club International Credit Card
                    Select Case True
                        ' 14 or 16 digits go to Luhn_check.
                        Case Len(tCredit_card_number) = 14
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Len(tCredit_card_number) = 16
                            Luhn_check(tCredit_card_number)
                        Case Else
                            uError.Message = "The Credit Card number entered is incomplete. It should have 14 or 16 digits."
                            tCheck_collection_return = False
                    End Select
                    tCreditCardType(0) = "Diners' Club International"

                ' Mixes four- and six-digit prefixes; 564182 sits here so it is caught before the
                ' 5-prefix cases below.
                Case Mid(tCredit_card_issuer_identification, 1, 4) = "4903" Or Mid(tCredit_card_issuer_identification, 1, 4) = "4905" Or Mid(tCredit_card_issuer_identification, 1, 4) = "4911" Or Mid(tCredit_card_issuer_identification, 1, 4) = "4936" Or Mid(tCredit_card_issuer_identification, 1, 6) = "564182" Or Mid(tCredit_card_issuer_identification, 1, 6) = "633110" Or Mid(tCredit_card_issuer_identification, 1, 4) = "6333" Or Mid(tCredit_card_issuer_identification, 1, 4) = "6759"
                    ''Note: All Maestro card numbers start with a 5. Some, of these cards do not follow the mod-10 Luhn algorithm validation
                    '    Maestro Credit Card  -- sort before Mastercard and Visa as uses also apply there
                    If Len(tCredit_card_number) = 16 Or Len(tCredit_card_number) = 18 Or Len(tCredit_card_number) = 19 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 or 19 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Maestro"

                ' 417500, 4917 and 4913 must stay above the "4" Visa case, which would otherwise
                ' claim them.
                Case Mid(tCredit_card_issuer_identification, 1, 6) = "417500" Or Mid(tCredit_card_issuer_identification, 1, 4) = "4917" Or Mid(tCredit_card_issuer_identification, 1, 4) = "4913"
                    '    Maestro UK Domestic Credit Card - sort before Mastercard and Visa as uses also apply there
                    If Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Maestro"

                ' Any 4 prefix not matched above; 13 or 16 digits.
                Case Mid(tCredit_card_issuer_identification, 1, 1) = "4"
                    '    Visa Card
                    '    Note: All Visa card numbers start with a 4. New cards have 16 digits. Old cards have 13.
                    If Len(tCredit_card_number) = 13 Or Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 13 or 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Visa"

                Case Mid(tCredit_card_issuer_identification, 1, 4) = "5020" Or Mid(tCredit_card_issuer_identification, 1, 4) = "5038" Or Mid(tCredit_card_issuer_identification, 1, 4) = "6304" Or Mid(tCredit_card_issuer_identification, 1, 4) = "6759"
                    '    Note: All Maestro card numbers start with a 5. Some, of these cards do not follow the mod-10 Luhn algorithm validation
                    '    Maestro Credit Card  -- sort before Mastercard and Visa as uses also apply there
                    Select Case True
                        Case Len(tCredit_card_number) = 16
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        ' An 18-digit number also goes to Luhn_check, as in the Diners' Club
                        ' International case.
                        Case Len(tCredit_card_number) = 18
                            Luhn_check(tCredit_card_number)
                        Case Else
                            uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                            tCheck_collection_return = False
                    End Select
                    tCreditCardType(0) = "Maestro"

                ' Two-digit range 51 to 55 inclusive; a 56 prefix goes on to the BankCard test.
                Case Val(Mid(tCredit_card_issuer_identification, 1, 2)) >= 51 And Val(Mid(tCredit_card_issuer_identification, 1, 2)) <= 55
                    '    MasterCard Credit Card
                    If Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "MasterCard"

                ' And binds tighter than Or, so this reads as 560221 to 560225 or prefix 5610;
                ' 560223 matches here, 560226 goes on to the "5" case.
                Case Val(tCredit_card_issuer_identification) >= 560221 And Val(tCredit_card_issuer_identification) <= 560225 Or Mid(tCredit_card_issuer_identification, 1, 4) = "5610"
                    '    BankCard Credit Card- NOTE: This card is no longer active and thus is not a valid card.
                    uError.Message = "The BankCard Credit Card is no longer an active valid card!"
                    tCheck_collection_return = False
                    'No information could be found from the 40+ sources researched
                    tCreditCardType(0) = "BankCard"

                ' Any other 5 prefix, such as 50 or 56 not listed above, is named Dankort.
                Case Mid(tCredit_card_issuer_identification, 1, 1) = "5"
                    '    Dankort Credit Card or maestro
                    '    Note: All Dankort card numbers start with dankort followed by 5. Some of these cards do not follow the mod-10 Luhn algorithm validation
                    If Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Dankort"

                ' 6011 or any 65 prefix, always 16 digits.
                Case Mid(tCredit_card_issuer_identification, 1, 4) = "6011" Or Mid(tCredit_card_issuer_identification, 1, 2) = "65"
                    '    Discover Credit Card
                    '    Note: All Discover card numbers start with 6. Cards after 1000 and before 7999 could be 65 or 644 through 649.
                    If Len(tCredit_card_number) = 16 Then
                        'Check this card number with LuhnCheck function
                        Luhn_check(tCredit_card_number)
                    Else
                        uError.Message = "The Credit Card number entered is incomplete. It should have 16 digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Discover"

                ' Six-digit numeric range 622126 to 622925 inclusive; 622125 and 622926 fall
                ' outside.
                Case Val(Mid(tCredit_card_issuer_identification, 1, 6)) >= 622126 And Val(Mid(tCredit_card_issuer_identification, 1, 6)) <= 622925
                    '    China Union Pay
                    Select Case True
                        ' Any length from 16 to 19 skips the message; none of them calls
                        ' Luhn_check.
                        Case Len(tCredit_card_number) = 16
                        Case Len(tCredit_card_number) = 17
                            GoTo Next_step
                        Case Len(tCredit_card_number) = 18
                            GoTo Next_step
                        Case Len(tCredit_card_number) = 19
                            GoTo Next_step
                        Case Else
                            uError.Message = "The Credit Card number entered is incomplete. It should have between 16 and 19 digits."
                            tCheck_collection_return = False
                    End Select
' Shared exit for the 17 to 19 digit cases.
Next_step:
                    tCreditCardType(0) = "China Union Pay"

                Case Mid(tCredit_card_issuer_identification, 1, 4) = "6334" Or Mid(tCredit_card_issuer_identification, 1, 4) = "6767"
                    '    Solo Credit Card
                    '    Solo cards can have issue numbers as well as the card number
                    Select Case True
                        ' 16, 18 or 19 digits go to Luhn_check; 17 is rejected.
                        Case Len(tCredit_card_number) = 16
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Len(tCredit_card_number) = 18
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Len(tCredit_card_number) = 19
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Else
                            uError.Message = "The Credit Card number entered is incomplete. It should have 16, 18 or 19 digits."
                            tCheck_collection_return = False
                    End Select
                    tCreditCardType(0) = "Solo"

                Case Mid(tCredit_card_issuer_identification, 1, 1) = "7"
                    '    Could not find a matching credit card for the issuer identification.
                    '    This could be a dankort card. No information could be found
                    '    from the 40+ sources researched to determine the validity of this card
                    If Len(tCredit_card_number) = 11 Then
                        'No check can be done.
                    Else
                        ' A 7 prefix passes with 11 digits and no further check.
                        uError.Message = "The Credit Card number entered is incomplete. It should have 11  digits."
                        tCheck_collection_return = False
                    End If
                    tCreditCardType(0) = "Dankort"

                Case Mid(tCredit_card_issuer_identification, 1, 4) = "8699"
                    '    Voyager
                    Select Case True
                        Case Len(tCredit_card_number) = 15
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Len(tCredit_card_number) = 16
                            'Check this card number with LuhnCheck function
                            Luhn_check(tCredit_card_number)
                        Case Else
                            uError.Message = "The Credit Card number entered is incomplete. It should have 15 or 16 digits."
                            tCheck_collection_return = False
                    End Select
                    tCreditCardType(0) = "Voyager"

                ' A 9 prefix is accepted at any length and sets no message.
                Case Mid(tCredit_card_issuer_identification, 1, 1) = "9"
                    '    Not registered with the International Organisation for Standardisation
                    'No information could be found from the 40+ sources researched
                    tCreditCardType(0) = "Other"

                ' Any prefix not matched above, for example one starting with 0 or 1 but not 1800.
                Case Else ' Could not find a matching credit card for the issuer identification.
                    uError.Message = "The Credit Card number entered is invalid. Check the first six digits, which are the Issuer Identification."
                    tCheck_collection_return = False
            End Select

            ' Every branch that rejects sets uError.Message, so one critical OK-only box shows the
            ' reason.
            If Not uError.Message = "" Then
                uOp.Result = Msgbox_LIS(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, frmMain.tabControl_main, udtDialogue_position.Top_left)
            End If
        End If

        If tCheck_collection_return Then
        Else
            ' -1 marks a failed number whenever the flag is False.
            tReturnCode = -1
        End If

        ' The dialog result is not kept in uOp.Result. The check's outcome is kept in uOp.Success.
        uOp.Result = Nothing
        uOp.Success = tCheck_collection_return


    End Sub
    Public Sub Luhn_check(ByVal tCredit_card_number)
        Stop
    End Sub
    Public Sub Nested_if_01()
        uOp.Subr = "Nested if 01"
        Dim i As Short
        Dim tArray1(10) As String
        Dim tArray2(10) As String
        ' True only when i is between 1 and 10 and both arrays hold equal strings at index i.
        If (i = 1 And tArray1(1) = tArray2(1)) Or _
    (i = 1 And tArray1(1) = tArray2(1)) Or _
    (i = 2 And tArray1(2) = tArray2(2)) Or _
    (i = 3 And tArray1(3) = tArray2(3)) Or _
    (i = 4 And tArray1(4) = tArray2(4)) Or _
    (i = 5 And tArray1(5) = tArray2(5)) Or _
    (i = 6 And tArray1(6) = tArray2(6)) Or _
    (i = 7 And tArray1(7) = tArray2(7)) Or _
    (i = 8 And tArray1(8) = tArray2(8)) Or _
    (i = 9 And tArray1(9) = tArray2(9)) Or _
    (i = 10 And tArray1(10) = tArray2(10)) Then

        End If

        uOp.Subr = ""
    End Sub
    Public Sub Nested_if_02()
        uOp.Subr = "Nested if 02"
        Dim i As Short
        Dim tArray1(10) As String
        Dim tArray2(10) As String
        Dim tStartIndex = 1
        Dim tStopIndex As Short = 10
        ' Loop form of the condition in Nested_if_01: index 1 to 10, leaving at the first index
        ' equal to i whose elements match in both arrays.
        For tIndex = tStartIndex To tStopIndex
            If (i = tIndex And tArray1(tIndex) = tArray2(tIndex)) Then
                Exit For
            End If
        Next

        uOp.Subr = ""
    End Sub
End Module
