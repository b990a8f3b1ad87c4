Public Module clsNetwork
End Module
