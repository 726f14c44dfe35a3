' Holds one debit/credit concept record and a list of them, each created empty on first read, and
' saves the record with getConn and gettrn. After saving, it clears the shared concept list held
' by ClsEnumerados.
Option Compare Text

Imports modEntities

Public Class ClsConceptoDebitoCredito
    Inherits ClsMain
    Private _ConceptoDebitoCredito As cred_deb_tipo
    Public Property ConceptoDebitoCredito() As cred_deb_tipo
        Get
            ' The getter never returns Nothing, so callers can fill fields without assigning a
            ' record first.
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
            ' Rows marked "D" are deleted, and any other mark goes to InsertUpdate; Option Compare
            ' Text makes "d" match too.
            If .EstadoFila = "D" Then
                .Delete(getConn, gettrn)
            Else
                .InsertUpdate(getConn, gettrn)
            End If
        End With
        ' Clears the shared list so it no longer holds the values from before this save.
        ClsEnumerados.Instancia.lst_credDebTipo = Nothing
    End Sub

End Class
