''' <summary>
''' The class Global.asax names. The runtime compiles Global.asax into a class of its own called
''' ASP.global_asax, the name the class in global_asax.vb has (and the pages use), so Global.asax
''' cannot inherit that class directly: it inherits it through this one.
''' </summary>
Public Class GlobalApplication
    Inherits ASP.global_asax
End Class
