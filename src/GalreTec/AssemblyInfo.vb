#Region "Microsoft.VisualBasic using directives"
Imports System
Imports Microsoft.VisualBasic
#End Region

Imports System.Reflection
Imports System.Runtime.InteropServices

' La información general de un ensamblado se controla a través del siguiente 
' conjunto de atributos. Cambie estos atributos para modificar la información
' asociada con un ensamblado.

' Revisar los valores de los atributos del ensamblado

<Assembly: AssemblyTitle("GalreTec")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("")> 
<Assembly: AssemblyProduct("GalreTec")> 
<Assembly: AssemblyCopyright("Copyright ©  2010")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)>

'El siguiente GUID sirve como identificador de typelib si se expone este proyecto a COM
<Assembly: Guid("d2f3eafb-1c73-4146-9d35-1485062cf784")> 

' La información de versión de un ensamblado consta de los cuatro valores siguientes:
'
'      Versión principal
'      Versión secundaria 
'      Número de compilación
'      Revisión
'
' Puede especificar todos los valores o usar los valores predeterminados de número de compilación y de revisión 
' usando el carácter '*'.

<Assembly: AssemblyVersion("2.0.0.1")> 
<Assembly: AssemblyFileVersion("1.0.0.0")> 
