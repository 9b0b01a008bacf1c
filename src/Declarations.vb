' Holds the program's module-wide state and named constants: global instances of option, database,
' table-name, help, user and music structures, plus string constants naming tables and
' subroutines, and a version date. Every global is a Public field of a Module, so all code shares
' one copy of each. Both structures with an Initialise method use the same guard, so repeat calls
' do nothing.
Option Explicit On
Option Compare Binary
Option Strict On

Imports System.Reflection
Imports System.Security.AccessControl
Imports Devart.Data.SQLite
Imports Template_common

Public Module Declarations

#Region "Structures - General"

    Public gOp As udtOp_uncommon ' Application's interpretation of user's operating options. User has no direct access to Application options.
    Public gMemory As udtDatabase_oledb
    Public gTables As udtTables_local

    Public Structure udtTables_local
        ''' <summary>
        ''' Const members belong to the type, so they are read as udtTables_local.International
        ''' without an instance.
        ''' </summary>
        Public Const International As String = "International"
        Public Const Preference_common As String = "Preference_common"

        Public Initialised As Boolean

        ''' <summary>
        ''' Sets the flag only on the instance it is called on; as this is a value type, calling it
        ''' through gTables changes the global, but calling it on a copy leaves the global
        ''' uninitialised.
        ''' </summary>
        Public Sub Initialise()
            If Initialised Then Exit Sub

            Initialised = True
        End Sub

    End Structure

    Public gCon_help As udtCon_help_uncommon
    Public Structure udtCon_help_uncommon
    End Structure

    Public gUser As udtUser_uncommon
    Public Structure udtUser_uncommon
    End Structure

#End Region

#Region "Enumerations - General"

    Public Enum udtDialogue_combobox_items
        ''' <summary>
        ''' Members take implicit values 0, 1 and 2 in order, so [Null] is the default of an unset
        ''' variable of this type.
        ''' </summary>
        [Null] '= 0
        a '= 1
        b '= 2
    End Enum

    Public gMusic As udtMusic

    Public Structure udtMusic

        Public Path_start As String
        ''' <summary>
        ''' Short caps the count at 32767.
        ''' </summary>
        Public File_count As Short
        Public File_original_full_name As String
        Public File_new_full_name As String
        Public File_original_name As String
        Public File_new_name As String
        Public File_extension As String
        Public Track_artist As String
        Public Track_album As String
        Public Track_comment As String
        Public Track_genre As String
        Public Track_number As String
        Public Track_title As String
        Public Track_year As String
        Public Message As String

    End Structure

#End Region

#Region "Structures - Operating options"
    Public Structure udtOp_uncommon

        Public Kernel_distributed As Boolean


    End Structure

    Public Structure udtgStandard_texts

        Public Initialised As Boolean

        Public Sub Initialise()
            If Initialised Then Exit Sub

            Initialised = True
        End Sub

    End Structure


#End Region

    ''' <summary>
    ''' Holds only constants, so it is used through the type name and never needs an instance.
    ''' </summary>
    Public Structure udtgApplication_subroutine_names
        Public Const Sentence_case_fn As String = "Sentence case fn"
        Public Const Kernel_distribute As String = "Kernel distribute"

        Public Const Test_sql_date_format As String = "Test sql date format"

        Public Const Preferences_common_write As String = "Preferences common write"

        ' Common
        Public Const Credit_card_number_check As String = "Credit card number check"
        Public Const Luhn_check As String = "Luhn check"

        ' Nested if
        Public Const Nested_if_01 As String = "Nested if 01"
        Public Const Nested_if_02 As String = "Nested if 02"

        Public Const Music_renamer As String = "Music renamer"
        Public Const dgvMusic_naming_clear As String = "dgvMusic_naming clear"
    End Structure

    ''' <summary>
    ''' VB date literals are always read as month/day/year, whatever the machine's culture.
    ''' </summary>
    Public Const cDeclarations_version As DateTime = #3/14/2021# ' mdy

End Module
