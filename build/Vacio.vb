' Fuente vacía: compila un proyecto que todavía no tiene fuentes propias.
