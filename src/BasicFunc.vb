Public Module BasicFunc
End Module
