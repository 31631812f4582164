Option Strict Off
Option Explicit On

Imports Zendelor.AddIn.DCore
Imports BRAROZO.X4D.SPAP

Namespace SPAP
#Region " --------------------- Public Code --------------------- "

#End Region '--------------------- Public Code ---------------------

End Namespace
