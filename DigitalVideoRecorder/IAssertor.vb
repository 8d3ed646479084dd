Imports System.Collections


''' <summary>
''' Unlike ICondition it returns nothing; both take the same context table and service provider.
''' </summary>
Public Interface IAssertor
    Sub Assert(ByVal context As Hashtable, ByVal services As System.IServiceProvider)
End Interface
