' Small working replacement of the third-party editor controls that the palette's control uses
' (option set and check editor), built on Windows Forms controls.

Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class ValueListItem
        Public Property DataValue As Object
        Public Property DisplayText As String
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>
    ''' One radio button an item, side by side; Value is the checked item's DataValue.
    ''' </summary>
    Public Class UltraOptionSet
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            Items = New ValueListItems(Me)
        End Sub

        Public ReadOnly Property Items As ValueListItems

        Public Property CheckedIndex As Integer
            Get
                Return Controls.Cast(Of RadioButton).ToList().FindIndex(Function(b) b.Checked)
            End Get
            Set(value As Integer)
                DirectCast(Controls(value), RadioButton).Checked = True
            End Set
        End Property

        Public ReadOnly Property Value As Object
            Get
                Dim index = CheckedIndex
                Return If(index < 0, Nothing, Items(index).DataValue)
            End Get
        End Property

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim width = ClientSize.Width \ Math.Max(1, Controls.Count)
            For index = 0 To Controls.Count - 1
                Controls(index).SetBounds(index * width, 0, width, ClientSize.Height)
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class ValueListItems
        Inherits List(Of ValueListItem)

        Private ReadOnly _owner As UltraOptionSet

        Friend Sub New(owner As UltraOptionSet)
            _owner = owner
        End Sub

        Public Overloads Sub AddRange(items As ValueListItem())
            MyBase.AddRange(items)
            For Each listItem In items
                _owner.Controls.Add(New RadioButton With {.Text = listItem.DisplayText})
            Next
        End Sub

    End Class

End Namespace
