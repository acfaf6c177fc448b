' Stands in for Telerik UI for WinForms (buttons, text boxes, labels, check boxes, the theme
' component), written from this project's callers. Each control is its Windows Forms
' counterpart; theme and element settings are only kept.

Imports System.ComponentModel

Namespace Telerik.WinControls

    ''' <summary>The layout element behind a control or item; its stretch settings are kept.</summary>
    Public Class RadElement
        Public Property StretchHorizontally As Boolean
        Public Property StretchVertically As Boolean
    End Class

End Namespace

Namespace Telerik.WinControls.Themes

    Public Class Office2007SilverTheme
        Inherits Component
    End Class

End Namespace

Namespace Telerik.WinControls.UI

    Public Class RadButton
        Inherits Button
        Implements ISupportInitialize

        Public Property ThemeName As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RadCheckBox
        Inherits CheckBox
        Implements ISupportInitialize

        Public Property ThemeName As String

        Public Sub New()
            AutoSize = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RadTextBox
        Inherits TextBox
        Implements ISupportInitialize

        Public Property AllowShowFocusCues As Boolean
        Public ReadOnly Property RootElement As New RadElement

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RadLabel
        Inherits Label
        Implements ISupportInitialize

        Public ReadOnly Property RootElement As New RadElement

        Public Sub New()
            ' The designer writes AutoSize only where it is turned off.
            AutoSize = True
        End Sub

        Public Property TextAlignment As ContentAlignment
            Get
                Return TextAlign
            End Get
            Set(value As ContentAlignment)
                TextAlign = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
