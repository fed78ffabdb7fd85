' Decides which installable products are offered to the user for install or update. The
' constructor creates one controller object per product. It passes the shared Enlace instance into
' VelraNo, PelleVan, Niu, GestionAddins, OVC and the Enlace integration, and passes the shared
' DigiIdentidad instance into both integrations. UpdateListaMostrar must be called after
' construction, and can be called again. It first sets each product's AccionSiNoInstalado from
' which other products are installed. It then builds ListaTodos as the candidate list, and finally
' copies into ListaMostrar those candidates that are installed or marked for install. Option
' Compare Text makes string comparisons with = case-insensitive.
Option Compare Text

Imports Lorvivex.DigigenV4Lexnet
Imports Lorvivex.Actualizar.LibreriaBase
Imports QuameTra.NtnAgent
Imports Lorvivex.NIU.Actualizar
Imports Lorvivex.VelraNo.Actualizar
Imports Lorvivex.NexoEscanIdentidad
Imports Lorvivex.SegundasCopias
Imports Lorvivex.Enlace.Actualizar
Imports Lorvivex.Enlace.gestion.Addins
Imports Lorvivex.DigiIdentidad
Imports Lorvivex.NexoDocumentosUnidos
Imports Lorvivex.EscanIdentidad.Visor
Imports QuameTra.OVC
Imports Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex
Imports Lorvivex.Integracion.DigiIdentidad.EscanIdentidad
Imports Lorvivex.PelleVan.Actualizar
Imports Lorvivex.Digigen.Nexo

Public Class ProductosClass
    Public Property Updater As QuameTraMain
    Public Property AgenteLicencias As QuameTraAgentMain
    Public Property VelraNo As VelraNoMain
    Public Property PelleVan As PelleVanMain
    Public Property Enlace As EnlaceMain
    Public Property GestionAddins As EnlaceGestionAddinsMain
    Public Property OVC As OvcMain
    Public Property Niu As NiuMain
    Public Property IntegracionDigiIdentidadEnlaceLorvivex As Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain
    Public Property IntegracionDigiIdentidadEscanIdentidad As Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain
    Public Property SegundasCopias As SegundasCopiasMain
    Public Property DigigenV4Lexnet As DigigenV4LexnetMain
    Public Property LorvivexVisor As EscanIdentidadVisorMain
    Public Property NexoEscanIdentidad As NexoEscanIdentidadMain
    Public Property DocumentosUnidos As NexoDocumentosUnidosMain
    Public Property DigiIdentidad As DigiIdentidadMain
    Public Property DigigenNexo As Lorvivex.Digigen.Nexo.LorvivexDigigenNexoMain
    Public Property DigigenNexo_AddinOutlook As Lorvivex.Digigen.Nexo.Addin.Outlook.LorvivexDigigenNexoAddinOutlookMain
    Public Property DigigenNexo_AddinWord As Lorvivex.Digigen.Nexo.Addin.Word.LorvivexDigigenNexoAddinWordMain
    ''' <summary>
    ''' Candidate products for the current call; cleared and rebuilt on every call to
    ''' UpdateListaMostrar, so entries never accumulate across calls.
    ''' </summary>
    Private Property ListaTodos As New List(Of IActualizarLibLorvivex)
    ''' <summary>
    ''' Rebuilt on every call; holds exactly the ListaTodos entries whose MostrarDisponible ended up
    ''' True.
    ''' </summary>
    Public Property ListaMostrar As New List(Of IActualizarLibLorvivex)
    ''' <summary>
    ''' Kept only for the selective visor check, which reads its TasksInfo.
    ''' </summary>
    Dim _objWithUpdatesInfo As Lorvivex.Actualizar.LibreriaBase.IHashUpdateInfo

    ''' <summary>
    ''' Enlace must be created before Niu, VelraNo, PelleVan, GestionAddins and OVC, and
    ''' DigiIdentidad before the two integrations, because those constructors receive these
    ''' instances.
    ''' </summary>
    Sub New(objWithUpdatesInfo As Lorvivex.Actualizar.LibreriaBase.IHashUpdateInfo)
        _objWithUpdatesInfo = objWithUpdatesInfo
        Updater = New QuameTraMain
        AgenteLicencias = New QuameTraAgentMain
        Enlace = New EnlaceMain
        Niu = New NiuMain(Enlace)
        VelraNo = New VelraNoMain(Enlace)
        PelleVan = New PelleVanMain(Enlace)
        GestionAddins = New EnlaceGestionAddinsMain(Enlace)
        OVC = New OvcMain(Enlace)
        SegundasCopias = New SegundasCopiasMain
        DigigenV4Lexnet = New DigigenV4LexnetMain
        LorvivexVisor = New EscanIdentidadVisorMain
        NexoEscanIdentidad = New NexoEscanIdentidadMain
        DocumentosUnidos = New NexoDocumentosUnidosMain
        DigiIdentidad = New DigiIdentidadMain(objWithUpdatesInfo)
        DigigenNexo = New Lorvivex.Digigen.Nexo.LorvivexDigigenNexoMain
        DigigenNexo_AddinOutlook = New Lorvivex.Digigen.Nexo.Addin.Outlook.LorvivexDigigenNexoAddinOutlookMain
        DigigenNexo_AddinWord = New Lorvivex.Digigen.Nexo.Addin.Word.LorvivexDigigenNexoAddinWordMain
        IntegracionDigiIdentidadEnlaceLorvivex = New Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain(Enlace, DigiIdentidad)
        IntegracionDigiIdentidadEscanIdentidad = New Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain(DigiIdentidad)
    End Sub

    ''' <summary>
    ''' All AccionSiNoInstalado decisions happen before the list is built, because both the
    ''' list-building branches and the final display loop read them.
    ''' </summary>
    Sub UpdateListaMostrar()
        ' Used only by the last Digigen branch, for its IntegracionDigigenActivada flag.
        Dim cls As New Lorvivex.Actualizar.LibreriaBase.ClsConfigUtl

        Updater.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo

        Updater.MostrarDisponible = True
        AgenteLicencias.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo

        'SEGUNDAS COPIAS
        If Enlace.EstaInstalado Or SegundasCopias.EstaInstalado Then
            ' Without Enlace or SegundasCopias, VelraNo and PelleVan are never installed fresh.
            ' Because Or does not short-circuit, both EstaInstalado checks always run.
            VelraNo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        Else
            VelraNo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        End If
        If Enlace.EstaInstalado Or SegundasCopias.EstaInstalado Then
            PelleVan.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        Else
            PelleVan.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        End If
        '*****

        'VISOR 
        If LorvivexVisor.EstaInstalado Then
            ' These blocks run after the Enlace/SegundasCopias test and override it, so an
            ' installed visor forces VelraNo and PelleVan to be installed even without
            ' Enlace.
            VelraNo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
            PelleVan.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        End If

        'SEGUNDAS COPIAS
        If SegundasCopias.EstaInstalado Then
            VelraNo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
            PelleVan.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        End If

        ' This integration is never installed fresh; it enters ListaTodos further down only when
        ' already installed.
        IntegracionDigiIdentidadEscanIdentidad.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca

        ' GestionAddins, OVC and Niu, which were built on Enlace, can only be newly installed when
        ' Enlace itself is installed.
        If Enlace.EstaInstalado Then
            GestionAddins.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        Else
            GestionAddins.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        End If

        If Enlace.EstaInstalado Then
            OVC.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        Else
            OVC.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        End If

        If Enlace.EstaInstalado Then
            Niu.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        Else
            Niu.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        End If

        ' Enlace is never installed by this logic. When Enlace is not installed, the final loop
        ' sets it not shown, since its action is LoInstalo_Nunca.
        Enlace.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo_Nunca
        Enlace.MostrarDisponible = Enlace.EstaInstalado

        SimpleLog.Log("Verificando productos disponibles ...")

        ListaTodos.Clear()
        ' These ten products are always candidates; the final loop decides whether each is shown.
        ListaTodos.AddRange(New IActualizarLibLorvivex() {Updater, AgenteLicencias, VelraNo, PelleVan, GestionAddins, OVC, Niu, Enlace, SegundasCopias, DocumentosUnidos})
        ' The order of these ElseIf tests matters. Reaching the Enlace branch implies the earlier
        ' branch for NexoEscanIdentidad-without-visor failed, so NexoEscanIdentidad is not
        ' installed there. The last branch is reached only when Enlace is also not installed.
        If LorvivexVisor.EstaInstalado And NexoEscanIdentidad.EstaInstalado Then
            'NexoEscanIdentidad incluye visor. No podemos instalarlo por separado
            ListaTodos.Add(NexoEscanIdentidad)
        ElseIf LorvivexVisor.EstaInstalado And Not NexoEscanIdentidad.EstaInstalado Then
            ListaTodos.Add(LorvivexVisor)
        ElseIf Not LorvivexVisor.EstaInstalado And NexoEscanIdentidad.EstaInstalado Then
            'Esta situación no debería ocurrir nunca porque NexoEscanIdentidad ya incluye el visor
            'Parece ser que esta situación se ha producido con lo cual si no incluimos el visor otro problema en el sistema actual se desencadena (el acceso directo al visor no funciona)
            'Con cual hay que hacer que se instale de nuevo el visor
            SimpleLog.Log("OJO: Instalación inconsistente. NexoEscanIdentidad incluye siempre el visor. Pero este último no se encuentra instalado")
            SimpleLog.Log("Añadiendo el visor a la lista de productos para que sea instalado automáticamente")
            ' The visor is marked for install before being added, so the final loop shows it even
            ' though it is missing.
            LorvivexVisor.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
            ListaTodos.Add(LorvivexVisor)
            ListaTodos.Add(NexoEscanIdentidad)

            'Verificamos si el producto viene con selección para mostrarlo o no dependiendo de la empresa
        ElseIf Not LorvivexVisor.EstaInstalado And Enlace.EstaInstalado Then
            Dim blnAgregarProducto As Boolean = False
            ' If no task named VisorSetup exists (case-insensitive), blnAgregarProducto stays
            ' False and the visor is not offered.
            Dim objTaskInfoLorvivexVisor As TaskInfo = _objWithUpdatesInfo.UpdatesInfo.TasksInfo.FirstOrDefault(Function(f) f.Name.ToLower = "VisorSetup".ToLower)
            If objTaskInfoLorvivexVisor IsNot Nothing Then
                ' A non-selective task offers the visor everywhere. A selective one offers it only
                ' when this installation's GUID or this machine's GUID appears in the task's
                ' lists.
                If Not objTaskInfoLorvivexVisor.Selective Then
                    blnAgregarProducto = True
                Else
                    Dim cls1 As New ClsConfigUtl
                    Dim obj As New ClsGUID
                    Dim gi = obj.CleanGUID(cls1.InstallationGUID)
                    Dim mi = obj.CleanGUID(LibreriaBaseMain.GetMachineGUID())
                    ' Both sides pass through the same CleanGUID call, so listed and local GUIDs
                    ' are compared in the same form.
                    Dim InstallationOK = objTaskInfoLorvivexVisor.InstallationGUIDs.Any(Function(f) obj.CleanGUID(f) = gi)
                    Dim machineOK = objTaskInfoLorvivexVisor.MachineGUIDs.Any(Function(f) obj.CleanGUID(f) = mi)
                    If InstallationOK Or machineOK Then
                        blnAgregarProducto = True
                    End If
                End If
            End If
            If blnAgregarProducto Then
                LorvivexVisor.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
                ListaTodos.Add(LorvivexVisor)
            End If
        ElseIf Not LorvivexVisor.EstaInstalado And Not NexoEscanIdentidad.EstaInstalado Then
            'NO HACEMOS NADA PORQUE FALLA: REQUIERE LICENCIAS DE NEXO - NO HACER ACTUALIZACION DE NEXO SIN LICENCIAS CONFIGURADAS
        End If
        ' Thanks to AndAlso, the branch is converted only when DigiIdentidad is installed and
        ' NexoEscanIdentidad is not. Branch "4" qualifies and "3" does not; a branch that cannot
        ' convert to Int16 makes Convert.ToInt16 throw.
        If (Not NexoEscanIdentidad.EstaInstalado) AndAlso DigiIdentidad.EstaInstalado AndAlso Convert.ToInt16(DigiIdentidad.InstalledBranch) > 3 Then ListaTodos.Add(DigiIdentidad)
        If IntegracionDigiIdentidadEscanIdentidad.EstaInstalado Then ListaTodos.Add(IntegracionDigiIdentidadEscanIdentidad)
        ' When not installed, the Enlace integration is still a candidate if its action is already
        ' LoInstalo; this method never sets that action.
        If IntegracionDigiIdentidadEnlaceLorvivex.EstaInstalado Then
            ListaTodos.Add(IntegracionDigiIdentidadEnlaceLorvivex)
        ElseIf IntegracionDigiIdentidadEnlaceLorvivex.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo Then
            ListaTodos.Add(IntegracionDigiIdentidadEnlaceLorvivex)
        End If
        '**********DIGIGEN LEXNET
        If DigigenV4Lexnet.EstaInstalado And DigigenNexo.EstaInstalado Then
            'CASO 1: SI DISPONGO DE LA VERSIÓN 4 caduca y NEXO CONTINUARÉ ACTUALIZANDO AMBAS
            ListaTodos.Add(DigigenV4Lexnet)
            ListaTodos.Add(DigigenNexo)
        ElseIf DigigenV4Lexnet.EstaInstalado And Not DigigenNexo.EstaInstalado Then
            'CASO 2: SI DISPONGO DE LA VERSIÓN 4 caduca AÚN Y NO TENGO NEXO ACTUALIZO VERSIÓN 4
            ListaTodos.Add(DigigenV4Lexnet)
        ElseIf Not DigigenV4Lexnet.EstaInstalado And DigigenNexo.EstaInstalado Then
            'CASO 3: esta versión ya no dispone de licencia caduca y NO tiene la antigua versión
            ListaTodos.Add(DigigenNexo)
        ElseIf Not DigigenNexo.EstaInstalado AndAlso Enlace.EstaInstalado AndAlso cls.IntegracionDigigenActivada AndAlso Enlace.Branch.ToLower = "nexo" Then
            ListaTodos.Add(DigigenNexo)
            ' Setting LoInstalo here is what lets the add-in loop below, and the final loop, treat
            ' Nexo as a pending install.
            DigigenNexo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
        End If
        '********************

        '*******************ADD INS OUTLOOK Y WORD
        For Each objLib As LibreriaBaseMain In New List(Of LibreriaBaseMain) From {DigigenNexo_AddinOutlook, DigigenNexo_AddinWord}
            If objLib.EstaInstalado Then
                ListaTodos.Add(objLib)
            ElseIf ListaTodos.Contains(DigigenNexo) Then
                If Not DigigenNexo.EstaInstalado AndAlso DigigenNexo.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo Then
                    objLib.AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo
                    ListaTodos.Add(objLib)
                End If
            End If
        Next
        '**************************

        ListaMostrar.Clear()

        ' MostrarDisponible is recomputed here for every candidate, overriding earlier assignments
        ' such as Updater's and Enlace's. For example, PelleVan, not installed and set to
        ' LoInstalo_Nunca, gets False and stays out of ListaMostrar.
        For Each [Lib] In ListaTodos
            If [Lib].EstaInstalado Then
                SimpleLog.Log([Lib].ProductID & " está instalado => Disponible SI")
                [Lib].MostrarDisponible = True
            Else
                If [Lib].AccionSiNoInstalado = AccionSiNoInstaladoEnum.LoInstalo Then
                    SimpleLog.Log([Lib].ProductID & " NO está instalado pero su acción es instalar => Disponible SI")
                    [Lib].MostrarDisponible = True
                Else
                    SimpleLog.Log([Lib].ProductID & " NO está instalado y su acción es NO instalar => Disponible NO")
                    [Lib].MostrarDisponible = False
                End If
            End If
            If [Lib].MostrarDisponible Then
                ListaMostrar.Add([Lib])
            End If
        Next

    End Sub
End Class
