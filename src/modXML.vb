Public Module modXML
End Module
