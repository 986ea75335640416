' Small working replacement of the third-party calculation manager: a formula is evaluated by the
' framework's DataColumn expressions, in which a named reference is written as [name].

Imports System.Data

Namespace Infragistics.Win.CalcEngine

    Public Class UltraCalcValue

        Private ReadOnly _value As Object

        Friend Sub New(value As Object)
            _value = value
        End Sub

        Public ReadOnly Property IsError As Boolean
            Get
                Return TypeOf _value Is Exception
            End Get
        End Property

        Public Function ToDouble() As Double
            Return Convert.ToDouble(_value)
        End Function

        Public Function ToInt() As Integer
            Return Convert.ToInt32(_value)
        End Function

        Public Overrides Function ToString() As String
            Return If(IsError, DirectCast(_value, Exception).Message, Convert.ToString(_value, Globalization.CultureInfo.InvariantCulture))
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinCalcManager

    Public Class UltraCalcManager
        Inherits ComponentModel.Component

        Public ReadOnly Property NamedReferences As New Dictionary(Of String, String)

        Public Sub ResetNamedReferences()
            NamedReferences.Clear()
        End Sub

        Public Function Calculate(formula As String) As CalcEngine.UltraCalcValue
            Dim table As New DataTable With {.Locale = Globalization.CultureInfo.InvariantCulture}
            Try
                For Each reference In NamedReferences
                    table.Columns.Add(reference.Key, GetType(Double), reference.Value)
                Next
                table.Columns.Add(String.Empty, GetType(Object), formula)
                table.Rows.Add(table.NewRow())
                Return New CalcEngine.UltraCalcValue(table.Rows(0)(table.Columns.Count - 1))
            Catch ex As Exception
                Return New CalcEngine.UltraCalcValue(ex)
            End Try
        End Function

    End Class

End Namespace
