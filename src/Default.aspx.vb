''' <summary>
''' Serves the start page, listing the default model's visible Dynamic Data tables in a menu, and
''' holds a generator that writes one partial-class source file per table. Page_Load binds
''' MetaModel.Default.VisibleTables to Menu1 and throws when that list is empty.
''' GerarAquivosDeMetadados walks the same list and starts each file with the block from
''' CarregarImports. It then emits a MetadataType-tagged partial entity class and a companion
''' _Metadata class with one private field and one property per column.
''' </summary>
Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tables As IList = System.Web.DynamicData.MetaModel.Default.VisibleTables
        ' Failing early on an empty list turns what would be a blank menu into an explicit error.
        If tables.Count = 0 Then
            Throw New InvalidOperationException("There are no accessible tables. Make " & _
                "sure that at least one data model is registered in Global.asax and scaffolding is " & _
                "enabled or implement custom pages.")
        End If
        Menu1.DataSource = tables
        Menu1.DataBind()
    End Sub

    Private Sub GerarAquivosDeMetadados()

        For i As Integer = 0 To System.Web.DynamicData.MetaModel.Default.VisibleTables.Count - 1
            Dim control As New Marlin.Text.Controller()
            ' The setting is joined directly to the entity name, so it must end with a path
            ' separator; for entity Product the file name becomes the setting followed by
            ' ProductPartial.vb.
            Dim caminho As String = System.Configuration.ConfigurationManager.AppSettings("CaminhoVOL") & System.Web.DynamicData.MetaModel.Default.VisibleTables(i).EntityType.Name & "Partial.vb"
            Dim cabecalho As String = CarregarImports()
            Dim sb As New System.Text.StringBuilder
            ' The header and namespace opening are built for every table but written only when the
            ' file is new.
            sb.Append(cabecalho + vbCrLf + "Namespace ManutencaoDataContext" + vbCrLf)

            ' Existing files are never overwritten, so hand edits survive later runs; deleting a
            ' file is the way to regenerate it.
            If Not control.FileExists(caminho) Then
            control.OpenNewFile(caminho)
                sb.Append(vbTab + "<MetadataType(GetType(" + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).EntityType.Name + "_Metadata))> _" + vbCrLf)
                sb.Append(vbTab + "Partial Public Class " + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).EntityType.Name + vbCrLf)
                sb.Append(vbTab + "End Class" + vbCrLf + vbCrLf)
                sb.Append(vbTab + "Class " + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).EntityType.Name + "_Metadata" + vbCrLf + vbCrLf)
                For j As Integer = 0 To System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns.Count - 1
                    ' The type name comes from the column's TypeCode: a name containing Int32
                    ' becomes Integer and any other is used as is, so Int32 column Id gives
                    ' Private _Id as Integer and String column Name gives Private _Name as String.
                    sb.Append(vbTab + vbTab + "Private _" + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).Name + " as " & IIf(InStr(System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString, "Int32") > 0, "Integer", System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString) & vbCrLf)
                Next
                sb.Append(vbCrLf)
                For j As Integer = 0 To System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns.Count - 1
                    ' The same Int32-to-Integer mapping is repeated for the field, the property
                    ' and the Set parameter, so a change to it must be made in all three places.
                    sb.Append(vbTab + vbTab + "Public Property " + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).Name + "() as " & IIf(InStr(System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString, "Int32") > 0, "Integer", System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString) & vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + "Get" + vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + vbTab + "Return _" + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).Name + vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + "End Get" + vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + "Set(ByVal value As " & IIf(InStr(System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString, "Int32") > 0, "Integer", System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).TypeCode.ToString) & ")" & vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + vbTab + "_" + System.Web.DynamicData.MetaModel.Default.VisibleTables(i).Columns(j).Name + " = Value" + vbCrLf)
                    sb.Append(vbTab + vbTab + vbTab + "End Set" + vbCrLf)
                    sb.Append(vbTab + vbTab + "End Property" + vbCrLf + vbCrLf)
                Next
                sb.Append(vbTab + "End Class" + vbCrLf)
                ' The whole text, with no line break after End Namespace, goes to the file in a
                ' single WriteLine call.
                sb.Append("End Namespace")
                control.WriteLine(sb.ToString)
                control.CloseFile()
                control = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the fixed Imports block, one statement per CRLF-terminated line, that heads every
    ''' generated file above its namespace.
    ''' </summary>
    Private Function CarregarImports() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("Imports System" + vbCrLf)
        sb.Append("Imports System.Collections.Generic" + vbCrLf)
        sb.Append("Imports System.ComponentModel" + vbCrLf)
        sb.Append("Imports System.Data" + vbCrLf)
        sb.Append("Imports System.Data.Linq" + vbCrLf)
        sb.Append("Imports System.Data.Linq.Mapping" + vbCrLf)
        sb.Append("Imports System.Linq" + vbCrLf)
        sb.Append("Imports System.Linq.Expressions" + vbCrLf)
        sb.Append("Imports System.Reflection" + vbCrLf)
        sb.Append("Imports System.ComponentModel.DataAnnotations" + vbCrLf)
        sb.Append("Imports Catalyst.ComponentModel.DataAnnotations" + vbCrLf)
        sb.Append("Imports System.Web.DynamicData" + vbCrLf)
        Return sb.ToString
    End Function
End Class
