' Turns update operations (checking, updating, opening a check page and changing a wait period)
' into integer result codes, with 0 for success. ActualizarVersion calls ComprobarVersion first,
' because that call builds the shared Actualizador field from the update file. Most failures also
' store an exception in m_UltimaExcepcion.
Imports System.Data.SqlClient
Imports System.Resources
Imports System.Windows.Forms

Imports PriviTix.DLLCOM

Namespace DLLCOM
Partial Public Class CConfiguracion

        Public Function ComprobarVersion() As Integer

            ' A nonzero license permission value is returned as the result code, before any
            ' updater is built.
            If PermisoLicenciaActualizar <> 0 Then
                Return PermisoLicenciaActualizar
            End If

            Actualizador = New CActualizador(M_Utilidades.ObtenerArchivoActualizacion())
            If Actualizador.ComprobarVersion() = False Then
                m_UltimaExcepcion = Excepciones(7)
                Return 7
            Else
                Return 0
            End If

        End Function

        Public Function ActualizarVersion() As Integer

            ' A nonzero check result, such as 7 for a failed version check, is passed back
            ' unchanged.
            Dim nComprobacion As Integer = ComprobarVersion()
            If nComprobacion = 0 Then
                Dim nError As Integer
                nError = Actualizador.ActualizarBajoDemanda(True, True)
                If nError > 0 Then
                    ' Every positive updater error becomes 500, and only m_UltimaExcepcion keeps
                    ' the specific cause.
                    m_UltimaExcepcion = Actualizador.CasoExcepcion(nError)
                    Return 500
                End If
            Else
                Return nComprobacion
            End If
            Return 0
        End Function

        Public Function AbrirPaginaComprobacion() As Integer

            Actualizador = New CActualizador(M_Utilidades.ObtenerArchivoActualizacion())

            Dim nError As Integer
            nError = Actualizador.AbrirPaginaComprobacion()
            ' A positive error also becomes 500, here with the updater's last exception stored.
            If nError > 0 Then
                m_UltimaExcepcion = Actualizador.UltimaExcepcion
                Return 500
            Else
            End If

        End Function

        Public Function CambiarPeriodoEspera(nDias As UShort) As Integer

            Actualizador = New CActualizador(M_Utilidades.ObtenerArchivoActualizacion())
            ' A failed change returns 8 and leaves m_UltimaExcepcion as it was.
            If Actualizador.CambiarPeriodoEspera(nDias) = False Then
                Return 8
            Else
                Return 0
            End If

        End Function

    End Class

End Namespace
