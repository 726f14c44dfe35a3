' Groups fixed letter and number codes into structures that act as named lists, one structure per
' field, so callers can write TipoDeDocumentoFiscal.NotaCredito instead of a bare letter. None
' holds state or has methods. The same letter can mean different things in different structures:
' "C" is FormularioContinuo, NoSeRealizaDNFH, PequenoContribuyenteEventual and LetraC. So a code
' only has meaning together with the structure it came from.
Imports modEntidad
Imports System.Windows.Forms

Namespace EpsonDatosEstructurados

    Public Structure TipoDeSalidaImpresa
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance field, so this byte lets the
        ''' structure compile; the same holds for each relleno below.
        ''' </summary>
        Private relleno As Byte
        Const FormularioContinuo As String = "C"
        Const HojaSuelta As String = "S"
    End Structure

    Public Structure CantidadDeCopias
        Private relleno As Byte
        ''' <summary>
        ''' Unlike the other groups, these codes are Integer, covering one to five copies.
        ''' </summary>
        Const Una As Integer = 1
        Const Dos As Integer = 2
        Const Tres As Integer = 3
        Const Cuatro As Integer = 4
        Const Cinco As Integer = 5
    End Structure

    Public Structure FormatoAlmacenarDatos
        Private relleno As Byte
        Const NoSeRealizaDNFH As String = "C"
        Const SiSeRealizaDNFH As String = "G"
    End Structure

    ''' <summary>
    ''' Uses the same letters as IvaEmisor for the six categories both share, and adds F, S, C and
    ''' V, which appear only for a buyer.
    ''' </summary>
    Public Structure IvaComprador
        Private relleno As Byte
        Const Inscripto As String = "I"
        Const NoInscripto As String = "R"
        Const NoResponsable As String = "N"
        Const Exento As String = "E"
        Const Monotributo As String = "M"
        Const ConsumidorFinal As String = "F"
        Const NoCategorizado As String = "S"
        Const MonotributoSocial As String = "T"
        Const PequenoContribuyenteEventual As String = "C"
        Const PequenoContribuyenteEventualSocial As String = "V"
    End Structure

    Public Structure IvaEmisor
        Private relleno As Byte
        Const Inscripto As String = "I"
        Const NoInscripto As String = "R"
        Const NoResponsable As String = "N"
        Const Exento As String = "E"
        Const Monotributo As String = "M"
        Const MonotributoSocial As String = "T"
    End Structure

    Public Structure LineaBienDeUso
        Private relleno As Byte
        Const Imprime As String = "B"
        Const NoImprimie As String = "N"
    End Structure

    Public Structure TipoDeFormulario
        Private relleno As Byte
        Const Dibuja As String = "P"
        Const PreImpreso As String = "F"
        Const AutoImpreso As String = "A"
    End Structure

    Public Structure TipoDeDocumentoFiscal
        Private relleno As Byte
        Const TicketFactura As String = "T"
        Const NotaCredito As String = "M"
    End Structure

    Public Structure LetraDelDocumentoFiscal
        Private relleno As Byte
        Const LetraA As String = "A"
        Const LetraB As String = "B"
        Const LetraC As String = "C"
    End Structure

    Public Structure TamanoDeCaracteres
        Private relleno As Byte
        ''' <summary>
        ''' Sizes are kept as two-character strings, not numbers, like the other text codes.
        ''' </summary>
        Const Diez As String = "10"
        Const Doce As String = "12"
        Const Diecisiete As String = "17"
    End Structure

    Public Structure TipoDocumentoComprador
        Private relleno As Byte
        Const CIUT As String = "CUIT"
        Const CUIL As String = "CUIL"
        Const DNI As String = "DNI"
    End Structure

End Namespace
