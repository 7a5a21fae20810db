Option Strict On

Imports System.IO.Compression
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Net.WebRequestMethods
Imports Accord.Math.Geometry
Imports Newtonsoft.Json
Imports Accord.Math
Imports AutoUpdaterDotNET
Imports System.Resources
Imports VB = Microsoft.VisualBasic

Partial Public Class PhotoRT
    Inherits System.Windows.Forms.Form

#Region "Debug stuff"

    ' This sub is used for debugging purposes only
    Public Sub DebugStuff()
        ' Any exception raised inside this block is caught and discarded by the empty Catch, so a
        ' call to DebugStuff never passes an error back to its caller.
        Try

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Timers"

#End Region

End Class
