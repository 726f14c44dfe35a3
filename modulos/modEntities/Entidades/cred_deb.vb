Imports MySql.Data.MySqlClient

Partial Public Class cred_deb
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>La línea de la nota de crédito o débito (cred_deb_linea_id).</summary>
    Public Property Cred_Deb_Linea As factura_linea
        Get
            ' Both references point at factura_linea rows. This one points at the note's own line,
            ' which factura_linea.CredDeb finds through cred_deb_linea_id.
            Return Ref(Of factura_linea)(NameOf(cred_deb_linea_id))
        End Get
        Set(value As factura_linea)
            SetRef(NameOf(cred_deb_linea_id), value)
        End Set
    End Property
    ''' <summary>
    ''' The line of the original invoice. factura_linea.lst_CredDeb lists cred_deb rows by this
    ''' column.
    ''' </summary>
    Public Property Factura_linea As factura_linea
        Get
            Return Ref(Of factura_linea)(NameOf(factura_linea_id))
        End Get
        Set(value As factura_linea)
            SetRef(NameOf(factura_linea_id), value)
        End Set
    End Property
    Public Property cred_deb_linea_id As Integer
    Public Property factura_linea_id As Integer
    Public Property observaciones As String
End Class
