' Stand-in for Infragistics' XamDataGrid, a commercial grid that no registry serves: a WPF
' DataGrid that shows DataSource, taking its columns from FieldLayouts when AutoGenerateFields is
' False.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://infragistics.com/DataPresenter", "Infragistics.Windows.DataPresenter")>

Namespace Infragistics.Windows.DataPresenter

    Public Class XamDataGrid
        Inherits DataGrid

        Public Property FieldLayoutSettings As New FieldLayoutSettings
        Public ReadOnly Property FieldLayouts As New Collection(Of FieldLayout)

        Public Property DataSource As IEnumerable
            Get
                Return ItemsSource
            End Get
            Set(ByVal value As IEnumerable)
                AutoGenerateColumns = FieldLayoutSettings.AutoGenerateFields
                Columns.Clear()
                If Not AutoGenerateColumns Then
                    For Each layout As FieldLayout In FieldLayouts
                        For Each f As Field In layout.Fields
                            ' Every field becomes a plain text column in this stub, unlike
                            ' XamDataGrid, which picks a numeric, date or check box editor by
                            ' field type.
                            Columns.Add(New DataGridTextColumn With {.Header = f.Label, .Binding = New Binding(f.Name)})
                        Next
                    Next
                End If
                ItemsSource = value
            End Set
        End Property
    End Class

    Public Class FieldLayoutSettings
        Public Property AutoGenerateFields As Boolean = True
    End Class

    Public Class FieldLayout
        Public ReadOnly Property Fields As New Collection(Of Field)
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Label As String
    End Class

End Namespace
