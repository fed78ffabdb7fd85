Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports PriviTix

''' <summary>What the tests that answer the windows a job opens on other threads need under Mono's Windows Forms.</summary>
Friend Module Formularios
    ''' <summary>
    ''' The open forms of every thread, but for 044's waiting windows (FrmEspera*) unless deEspera: their job closes them
    ''' itself, and one closed by a test ends its thread, so that the job's own close then waits for that thread for ever.
    ''' Mono's list throws while another thread opens or closes a form: read again.
    ''' </summary>
    Friend Function FormulariosAbiertos(Optional deEspera As Boolean = False) As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().Where(Function(f) deEspera OrElse Not f.GetType().Name.StartsWith("FrmEspera")).ToArray()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    ''' <summary>
    ''' 044's waiting windows of ComenzarEsperaPlain that their job can no longer close: another one took their place in
    ''' M_Global.EsperaPlain before terminarEsperaPlain closed them (it ran before their thread had set it).
    ''' </summary>
    Friend Function EsperasHuerfanas() As Form()
        Return FormulariosAbiertos(True).Where(Function(f) TypeOf f Is FrmEsperaPlain AndAlso f IsNot M_Global.EsperaPlain AndAlso f.Visible AndAlso f.IsHandleCreated).ToArray()
    End Function

    <DllImport("libX11.so.6")>
    Private Function XInternAtom(pantalla As IntPtr, nombre As String, soloSiExiste As Boolean) As IntPtr
    End Function

    <DllImport("libX11.so.6")>
    Private Function XSendEvent(pantalla As IntPtr, ventana As IntPtr, propagar As Boolean, mascara As IntPtr, evento As Long()) As Integer
    End Function

    <DllImport("libX11.so.6")>
    Private Function XFlush(pantalla As IntPtr) As Integer
    End Function

    ' The display and the lock of Mono's X11 driver, read on each wake-up (the driver sets them when it starts).
    Private ReadOnly X11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
    Private ReadOnly CampoPantalla As FieldInfo = X11.GetField("DisplayHandle", BindingFlags.NonPublic Or BindingFlags.Static)
    Private ReadOnly CampoBloqueo As FieldInfo = X11.GetField("XlibLock", BindingFlags.NonPublic Or BindingFlags.Static)

    ''' <summary>
    ''' Wakes the thread of f. Mono's X11 driver has one wake-up socket that one thread running forms waits on at a time:
    ''' another such thread waits on the X connection alone and runs a call handed to it (BeginInvoke, Invoke) only once
    ''' an X event comes. This sends f's window a client message of its own, which the driver drops.
    ''' </summary>
    Friend Sub Despertar(f As Control)
        If Not f.IsHandleCreated Then Return
        Try
            Dim ventana = f.Handle
            Dim pantalla = CType(CampoPantalla.GetValue(Nothing), IntPtr)
            SyncLock CampoBloqueo.GetValue(Nothing)
                ' An XClientMessageEvent (type 33, format 32) in the 24 longs of an XEvent.
                Dim evento(23) As Long
                evento(0) = 33 : evento(3) = pantalla.ToInt64() : evento(4) = ventana.ToInt64() : evento(6) = 32
                evento(5) = XInternAtom(pantalla, "VbTests.Despertar", False).ToInt64()
                XSendEvent(pantalla, ventana, False, IntPtr.Zero, evento)
                XFlush(pantalla)
            End SyncLock
        Catch ex As InvalidOperationException ' closed meanwhile
        End Try
    End Sub

    ''' <summary>Runs accion on the thread of f (BeginInvoke), and wakes that thread (Despertar).</summary>
    Friend Function Publicar(f As Control, accion As Action) As IAsyncResult
        Try
            Publicar = f.BeginInvoke(accion)
        Catch ex As InvalidOperationException ' closed meanwhile
        End Try
        Despertar(f)
    End Function
End Module
