Imports modEntities
Imports Xunit

''' <summary>La gestión del cliente: se abre desde la lista de tareas con las pestañas de sus comprobantes.</summary>
Public Class GestionClienteTests

End Class
