Imports System.Windows.Forms
Imports System.Drawing, System.Drawing.Drawing2D, System.Drawing.Imaging, System.Drawing.Printing
Imports System.Windows, System.Windows.Controls, System.Windows.Markup, System.Windows.Media.Effects, System.Windows.Media, System.Windows.Shapes
Imports Microsoft.Win32, Microsoft.Windows.Controls
Partial Public Class WatermarkSettingsWindow : Inherits Window
#Region "UI"

    ''' <summary>
    ''' Each type is fully qualified because System.Windows.Forms is also imported, and it has its
    ''' own RadioButton, Label, TextBox, GroupBox and Button, so short names would be ambiguous.
    ''' </summary>
    Friend WithEvents rbPresetPositionMR As System.Windows.Controls.RadioButton
    Friend WithEvents rbPresetPositionBL As System.Windows.Controls.RadioButton
    Friend WithEvents rbPresetPositionBC As System.Windows.Controls.RadioButton
    Friend WithEvents rbPresetPositionBR As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' With WithEvents, handlers can attach through Handles clauses. Assigning a new control to the
    ''' field moves those handlers from the old control to the new one.
    ''' </summary>
    Friend WithEvents rbCustomPosition As System.Windows.Controls.RadioButton
    Friend WithEvents lblLeft As System.Windows.Controls.Label
    Friend WithEvents lblTop As System.Windows.Controls.Label
    Friend WithEvents txtLeft As System.Windows.Controls.TextBox
    Friend WithEvents txtTop As System.Windows.Controls.TextBox
    Friend WithEvents gbPadding As System.Windows.Controls.GroupBox
    Friend WithEvents lblPaddingLeft As System.Windows.Controls.Label
    Friend WithEvents txtPaddingLeft As System.Windows.Controls.TextBox
    Friend WithEvents lblPaddingRight As System.Windows.Controls.Label
    Friend WithEvents txtPaddingRight As System.Windows.Controls.TextBox
    Friend WithEvents lblPaddingTop As System.Windows.Controls.Label
    Friend WithEvents txtPaddingTop As System.Windows.Controls.TextBox
    Friend WithEvents lblPaddingBottom As System.Windows.Controls.Label
    Friend WithEvents txtPaddingBottom As System.Windows.Controls.TextBox
    Friend WithEvents btnOK As System.Windows.Controls.Button

#End Region

    Public Shared Instance As New WatermarkSettingsWindow
    Public WMark As Watermark

    Public Sub LoadEXIFTags()
        ' GAP: The text and image watermark settings window
    End Sub

End Class
