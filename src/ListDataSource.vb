Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.DynamicData
Imports System.Web.UI

Public Class ListDataSource
    Implements IAutoFieldGenerator

    ''' <summary>
    ''' Dynamic Data table whose columns GenerateFields turns into fields; it is set only by the
    ''' constructor.
    ''' </summary>
    Protected _table As MetaTable

    Public Sub New(ByVal table As MetaTable)
        _table = table
    End Sub

    ''' <summary>
    ''' Returns one DynamicField per scaffolded column, in the table's column order, except columns
    ''' named in the exclusion list.
    ''' </summary>
    Public Overridable Function GenerateFields(ByVal control As Control) As ICollection Implements IAutoFieldGenerator.GenerateFields
        Dim fields As New List(Of DynamicField)()
        Dim retiradas As List(Of String) = New List(Of String)
        retiradas.Add("Usuario")
        retiradas.Add("DataInclusao")
        retiradas.Add("DataAlteracao")

        For Each column As MetaColumn In _table.Columns
            If column.Scaffold Then
                'Retirando colunas
                If retiradas.Contains(column.Name) Then Continue For
                Dim field As New DynamicField()
                field.DataField = column.Name
                fields.Add(field)
            End If
        Next

        Return fields
    End Function
End Class
