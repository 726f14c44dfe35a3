Imports modEntities

''' <summary>Rubros de productos.</summary>
Public Class ClsRubro
    ''' <summary>Arma en el árbol los rubros, cada uno bajo su padre, con el rubro en Tag; con casillas si se pide.</summary>
    Public Shared Sub ArmarArbolRubros(trv As TreeView, lstRubro As List(Of rubro), conCasillas As Boolean)
        trv.CheckBoxes = conCasillas
        AgregarHijos(trv.Nodes, 0, lstRubro, New HashSet(Of Integer))
    End Sub

    Private Shared Sub AgregarHijos(nodos As TreeNodeCollection, padre_id As Integer, lstRubro As List(Of rubro), agregados As HashSet(Of Integer))
        For Each r In lstRubro.Where(Function(x) x.rubro_padre_id = padre_id AndAlso x.id <> padre_id).OrderBy(Function(x) x.descripcion)
            If Not agregados.Add(r.id) Then Continue For
            Dim n = nodos.Add(r.descripcion)
            n.Tag = r
            AgregarHijos(n.Nodes, r.id, lstRubro, agregados)
        Next
    End Sub
End Class
