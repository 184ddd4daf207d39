' Declares a form that holds twelve Double arrays and frees its component container on disposal;
' System.Math is imported so its members can be used unqualified.
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A VB upper bound of 12 gives 13 elements, indices 0 through 12.
    ''' </summary>
    Dim ODx(12) As Double
    Dim ODy(12) As Double
    Dim ODz(12) As Double
    Dim DD(12) As Double
    Dim θ(12) As Double
    Dim Pn(12) As Double
    Dim Pj(12) As Double
    Dim Pk(12) As Double
    ''' <summary>
    ''' An upper bound of 999999 creates one million Doubles, about 8 MB per array, each time a form
    ''' is constructed.
    ''' </summary>
    Dim PxL(999999) As Double
    Dim PyL(999999) As Double
    Dim PzL(999999) As Double

    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases the container only on an explicit dispose and only when it exists, before the
        ' base form disposes itself.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
