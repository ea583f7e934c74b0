' Windows Forms entry point and lifetime handling for this form: Main runs a message loop on a new
' instance, the constructor builds the controls through InitializeComponent, and Dispose frees the
' component container before the base form cleans up. The flags and string lists are Shared, so
' code can reach them without a form reference.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrontEndGUI
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RadioButtonExcel As RadioButton
    Friend WithEvents RadioButtonHTML As RadioButton
    Friend WithEvents Button9 As Button
    Friend WithEvents Button10 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents RadioButtonGG184 As RadioButton
    Friend WithEvents RadioButtonUniclass As RadioButton
    Friend WithEvents RadioButtonIgnore As RadioButton
    Friend WithEvents CheckBoxGG184 As CheckBox
    Friend WithEvents TextBoxUpdate As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CheckBoxUseLiveTables As CheckBox

    Public Shared pLineType As Boolean
    Public Shared pColour As Boolean
    Public Shared pLineWeight As Boolean
    Public Shared pTranparency As Boolean
    Public Shared pPlot As Boolean
    Public Shared playOn As Boolean
    Public Shared pFreeze As Boolean
    Public Shared pLayLock As Boolean
    Public Shared pVPFreeze As Boolean
    Public Shared pLoadLineTypes As Boolean
    Public Shared ListOfErrors As List(Of String)
    Public Shared TotalsLog As List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for COM-based features such as dialogs and
    ''' the clipboard.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' This blocks until the form closes, so the process ends when this window does.
        Application.Run(New FrontEndGUI())
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base cleanup run even if disposing the components throws.
        Try
            ' When disposing is False the call comes from the finalizer, where other managed
            ' objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
