''' <summary>
''' The network settings dialog that AddNet_Click and PropertiesNet_Click fill, show and read
''' through its default instance. OK and Cancel close it through their DialogResult.
''' </summary>
Public Class NetProperties

End Class
