Imports System.Runtime.CompilerServices

' The tests reach the dialogs' controls and routines from behind the licence check.
<Assembly: InternalsVisibleTo("VbTests")>
