#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

#End Region

''' <summary>
''' Has no members, so nothing here runs at startup.
''' </summary>
Public Module StartModule


End Module
