Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.DynamicData
Imports System.Web.UI

Public Class ListDataSource
    Implements IAutoFieldGenerator

    Protected _table As MetaTable

    Public Sub New(ByVal table As MetaTable)
        _table = table
    End Sub

    Public Overridable Function GenerateFields(ByVal control As Control) As ICollection Implements IAutoFieldGenerator.GenerateFields
        Dim fields As New List(Of DynamicField)()
        Dim pk As List(Of String) = New List(Of String)
        pk.Add("Usuario")
        pk.Add("DataInclusao")
        pk.Add("DataAlteracao")

        For Each column As MetaColumn In _table.Columns
            If column.Scaffold Then
                'Retirando pk
                If pk.Contains(column.Name) Then Continue For
                Dim field As New DynamicField()
                field.DataField = column.Name
                fields.Add(field)
            End If
        Next

        Return fields
    End Function
End Class
