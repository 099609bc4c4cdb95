Imports System.ComponentModel.DataAnnotations

' The filter template (~/DynamicData/Filters) each list column filters with, where its kind does not
' choose one (foreign keys take ForeignKey and booleans Boolean by themselves), and the field template of
' long texts.

Namespace Global.VOL.EvimailContext

    <MetadataType(GetType(ServicoMetadata))> Partial Public Class Servico
    End Class
    Friend Class ServicoMetadata
        <FilterUIHint("Text_Contains")> Public Property NomeServico As Object
        <FilterUIHint("Decimal")> Public Property ValorServico As Object
    End Class

    <MetadataType(GetType(UsuarioMetadata))> Partial Public Class Usuario
    End Class
    Friend Class UsuarioMetadata
        <FilterUIHint("Text")> Public Property Login As Object
        <FilterUIHint("DateTime")> Public Property DataNascimento As Object
    End Class

    <MetadataType(GetType(PedidoMetadata))> Partial Public Class Pedido
    End Class
    Friend Class PedidoMetadata
        <FilterUIHint("DateTime_Range")> Public Property DataPedido As Object
        <FilterUIHint("Integer")> Public Property QuantidadeItens As Object
        <FilterUIHint("Decimal_Range")> Public Property ValorTotal As Object
        <FilterUIHint("ForeignKey_MultiSelect")> Public Property Usuario As Object
    End Class

    <MetadataType(GetType(PedidoItemMetadata))> Partial Public Class PedidoItem
    End Class
    Friend Class PedidoItemMetadata
        <FilterUIHint("Integer_Range")> Public Property Quantidade As Object
    End Class

    <MetadataType(GetType(EmailMetadata))> Partial Public Class Email
    End Class
    Friend Class EmailMetadata
        <UIHint("MultilineText")> Public Property Corpo As Object
    End Class

End Namespace
