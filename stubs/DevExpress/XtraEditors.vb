' Stand-in for the DevExpress WinForms controls (DevExpress.Utils, .LookAndFeel, .XtraEditors):
' plain System.Windows.Forms controls with the members that DALRENOR calls. Not the vendor's code.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils

Namespace DevExpress.Utils
    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Class TextOptions
        ''' <summary>
        ''' Stored but never applied to any control, unlike DevExpress, where it aligns the text.
        ''' </summary>
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
    End Class

    Public Class AppearanceObject
        Public Property Font As Font
        Public Property BackColor As Color
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions

        ' Applies the font and back colour that the program asked for.
        Public Sub ApplyTo(ByVal target As Control)
            If Options.UseFont AndAlso Font IsNot Nothing Then target.Font = Font
            If Options.UseBackColor Then target.BackColor = BackColor
        End Sub
    End Class
End Namespace

Namespace DevExpress.LookAndFeel
    ''' <summary>
    ''' Only joins its container, whereas DevExpress's DefaultLookAndFeel sets the skin of its
    ''' controls.
    ''' </summary>
    Public Class DefaultLookAndFeel
        Inherits Component
        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines
        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItemComboBox
        Implements ISupportInitialize
        Private ReadOnly owner As ComboBox
        Public ReadOnly Property Buttons As New List(Of Controls.EditorButton)

        Public Sub New(ByVal owner As ComboBox)
            Me.owner = owner
        End Sub

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return owner.Items
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class XtraForm
        Inherits Form
        Public ReadOnly Property Appearance As New AppearanceObject

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Appearance.ApplyTo(Me)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize
        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub New()
            BorderStyle = BorderStyle.FixedSingle
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    ' A panel with its Text drawn as a caption bar above its contents.
    Public Class GroupControl
        Inherits PanelControl
        Private Const CaptionHeight As Integer = 19
        Private _showCaption As Boolean = True
        Public ReadOnly Property AppearanceCaption As New AppearanceObject

        Public Property ShowCaption As Boolean
            Get
                Return _showCaption
            End Get
            Set(ByVal value As Boolean)
                _showCaption = value
                PerformLayout()
                Invalidate()
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim area As Rectangle = MyBase.DisplayRectangle
                If ShowCaption Then area = New Rectangle(area.X, area.Y + CaptionHeight, area.Width, Math.Max(0, area.Height - CaptionHeight))
                Return area
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not ShowCaption Then Exit Sub
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, 0, 0, Width, CaptionHeight)
            Dim captionFont As Font = If(AppearanceCaption.Options.UseFont AndAlso AppearanceCaption.Font IsNot Nothing, AppearanceCaption.Font, Font)
            TextRenderer.DrawText(e.Graphics, Text, captionFont, New Point(4, 3), ForeColor)
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label
    End Class

    Public Class SimpleButton
        Inherits Button
        Public ReadOnly Property Appearance As New AppearanceObject

        Protected Overrides Sub OnCreateControl()
            Appearance.ApplyTo(Me)
            MyBase.OnCreateControl()
        End Sub
    End Class

    ' A push button that stays down: each click toggles Checked.
    Public Class CheckButton
        Inherits CheckBox
        Public Sub New()
            MyBase.Appearance = System.Windows.Forms.Appearance.Button
            TextAlign = ContentAlignment.MiddleCenter
        End Sub
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox
        Public ReadOnly Property Properties As Repository.RepositoryItemComboBox
        Public Property MenuManager As Object

        Public Sub New()
            Properties = New Repository.RepositoryItemComboBox(Me)
            ' Typing is never allowed here, whereas DevExpress's ComboBoxEdit accepts typed text
            ' unless its TextEditStyle forbids it.
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub
    End Class
End Namespace
