' Stand-in for the DevExpress editor controls (DevExpress.XtraEditors), which are not to be had:
' ComboBoxEdit, DateEdit and LabelControl on ordinary WinForms controls, with the members the
' designers set and the forms use.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevExpress.Utils

    Public Enum FormatType
        DateTime
    End Enum

    Public Class FormatInfo
        Public Property FormatString As String
        Public Property FormatType As FormatType
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
    End Class

    ''' <summary>Font settings; a font set here is applied to the owning control.</summary>
    Public Class AppearanceObject
        Private ReadOnly ApplyFont As Action(Of Font)

        Public Sub New(ApplyFont As Action(Of Font))
            Me.ApplyFont = ApplyFont
        End Sub

        Public ReadOnly Property Options As New AppearanceOptions

        Public WriteOnly Property Font As Font
            Set(value As Font)
                ApplyFont(value)
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public ReadOnly Kind As ButtonPredefines

        Public Sub New(Kind As ButtonPredefines)
            Me.Kind = Kind
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits List(Of EditorButton)
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class RepositoryItem
        Implements ISupportInitialize

        Public ReadOnly Property Buttons As New Controls.EditorButtonCollection

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As Utils.AppearanceObject

        Public Sub New()
            Appearance = New Utils.AppearanceObject(Sub(f) Font = f)
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        Public ReadOnly Property Items As ComboBox.ObjectCollection
        Public ReadOnly Property Appearance As Utils.AppearanceObject
        Public ReadOnly Property AppearanceDropDown As Utils.AppearanceObject

        Public Sub New(Owner As ComboBox)
            Items = Owner.Items
            Appearance = New Utils.AppearanceObject(Sub(f) Owner.Font = f)
            ' This sets the whole control's font, whereas in DevExpress AppearanceDropDown styles
            ' only the drop-down list.
            AppearanceDropDown = New Utils.AppearanceObject(Sub(f) Owner.Font = f)
        End Sub
    End Class

    ''' <summary>A drop-down list; EditValueChanged follows the selection.</summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As RepositoryItemComboBox
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New RepositoryItemComboBox(Me)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItem

        Public ReadOnly Property CalendarTimeProperties As New RepositoryItem
        ''' <summary>
        ''' These are never applied to the picker, whereas DevExpress formats and masks the shown
        ''' text with them.
        ''' </summary>
        Public ReadOnly Property DisplayFormat As New Utils.FormatInfo
        Public ReadOnly Property EditFormat As New Utils.FormatInfo
        Public ReadOnly Property Mask As New MaskProperties
    End Class

    Public Class MaskProperties
        Public Property EditMask As String
    End Class

    Public Class DateEdit
        Inherits DateTimePicker

        Public ReadOnly Property Properties As New RepositoryItemDateEdit

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                ' Nothing converts to Date.MinValue, which the DateTimePicker rejects as below its
                ' MinDate, and the getter always gives a Date; a DevExpress DateEdit accepts null
                ' and shows it empty.
                Me.Value = CDate(value)
            End Set
        End Property
    End Class

End Namespace
