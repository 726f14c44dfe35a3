' Keeps one debit/credit concept record and a list of them, each created on first read so getters
' never return Nothing. It persists the single record on the inherited connection and transaction,
' then clears a shared cached list.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports MySql.Data.MySqlClient

Public Class ClsConceptoDebitoCredito
    Inherits ClsMain

    Private _ConceptoDebitoCredito As cred_deb_tipo
    Public Property ConceptoDebitoCredito() As cred_deb_tipo
        Get
            If _ConceptoDebitoCredito Is Nothing Then
                _ConceptoDebitoCredito = New cred_deb_tipo
            End If
            Return _ConceptoDebitoCredito
        End Get
        Set(ByVal value As cred_deb_tipo)
            _ConceptoDebitoCredito = value
        End Set
    End Property

    Private _lstConceptoDebitoCredito As List(Of cred_deb_tipo)
    Public Property lstConceptoDebitoCredito() As List(Of cred_deb_tipo)
        Get
            If _lstConceptoDebitoCredito Is Nothing Then
                _lstConceptoDebitoCredito = New List(Of cred_deb_tipo)
            End If
            Return _lstConceptoDebitoCredito
        End Get
        Set(ByVal value As List(Of cred_deb_tipo))
            _lstConceptoDebitoCredito = value
        End Set
    End Property

    Public Sub PersistirConceptoDebitoCredito()
        With ConceptoDebitoCredito
            ' Only the row state "D" deletes; any other value, including an empty one, goes to
            ' InsertUpdate.
            If .EstadoFila = "D" Then
                .Delete(getConn, gettrn)
            Else
                .InsertUpdate(getConn, gettrn)
            End If
        End With
        ' Runs after either branch, but it is skipped if Delete or InsertUpdate throws.
        ClsEnumerados.Instancia.lst_credDebTipo = Nothing
    End Sub

End Class
