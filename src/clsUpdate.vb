Public Module clsUpdate
End Module
