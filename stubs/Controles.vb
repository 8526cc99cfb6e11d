' Stand-in for the two third-party button controls of the form's designer file
' (Arcadia.PowerTouch.PowerButton and Stimulsoft.Controls.StiButton): no package serves them.
' Plain Windows Forms buttons that keep the properties the designer sets; not the vendors' controls.
Namespace Global.Arcadia.PowerTouch

    Public Class PowerButtonEnum
        Public Enum asdAppearanceStyle
            asdDefaultAppearance
        End Enum
        Public Enum asdBorderStyle
            asdBSDefault
        End Enum
        Public Enum asdClickSound
            asdCSDefault
        End Enum
        Public Enum asdGradientStyleVariant
            asdDarkGray
        End Enum
        Public Enum asdFlatStyle
            asdFSDefault
        End Enum
        Public Enum asdMenuButtonStyle
            asdMBSDefault
        End Enum
        Public Enum asdXPColorScheme
            asdXCSDefault
        End Enum
    End Class

    Public Class PowerButton
        Inherits System.Windows.Forms.Button

        Public Property Active As Boolean
        Public Property AppearanceStyle As PowerButtonEnum.asdAppearanceStyle
        Public Property Bevel As Integer
        Public Property BorderColor As Color
        Public Property BorderStyle As PowerButtonEnum.asdBorderStyle
        Public Property ClickSound As PowerButtonEnum.asdClickSound
        Public Property CornerRoundingLevel As String
        Public Property CornerStyle As String
        Public Property DisabledBorderColor As Color
        Public Property DisabledFont As Font
        Public Property DisabledGradient As Boolean
        Public Property DownBorderColor As Color
        Public Property DownFont As Font
        Public Property DownGradient As Boolean
        Public Property DownGradientColor1 As Color
        Public Property DownGradientColor2 As Color
        Public Property DownGradientStyleVariant As PowerButtonEnum.asdGradientStyleVariant
        Public Shadows Property FlatStyle As PowerButtonEnum.asdFlatStyle
        Public Property Gradient As Boolean
        Public Property GradientColor1 As Color
        Public Property GradientColor2 As Color
        Public Property Menu As Boolean
        Public Property MenuButtonStyle As PowerButtonEnum.asdMenuButtonStyle
        Public Property MenuSelectionBackColor As Color
        Public Property MouseInBorderColor As Color
        Public Property MouseInBorderStyle As PowerButtonEnum.asdBorderStyle
        Public Property MouseInFont As Font
        Public Property MouseInGradient As Boolean
        Public Property MouseInGradientColor1 As Color
        Public Property MouseInGradientColor2 As Color
        Public Property MouseInSound As PowerButtonEnum.asdClickSound
        Public Property ShowDefaultBorder As Boolean
        Public Property ShowFocusBorder As Boolean
        Public Property ShowMenuButtonTriangle As Boolean
        Public Property TextMargins As String
        Public Property TextWrap As Boolean
        Public Property XPColorScheme As PowerButtonEnum.asdXPColorScheme

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If Gradient And ClientRectangle.Width > 0 And ClientRectangle.Height > 0 Then
                Using b As New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, GradientColor1, GradientColor2, 90.0F)
                    e.Graphics.FillRectangle(b, ClientRectangle)
                End Using
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            Else
                MyBase.OnPaint(e)
            End If
        End Sub
    End Class

End Namespace

Namespace Global.Stimulsoft.Controls

    Public Class StiButton
        Inherits System.Windows.Forms.Button
    End Class

End Namespace
