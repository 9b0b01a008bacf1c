Imports Microsoft.Win32

Imports System.Xml
Imports Devart.Data.SQLite
Imports System.Management
Imports System.Windows
Imports System.Linq  ' for LINQ
Imports System.Runtime.InteropServices.Marshal

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "frmMain_part_5_variables"

#End Region

End Class
