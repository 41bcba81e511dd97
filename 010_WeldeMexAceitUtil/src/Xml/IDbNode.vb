#Region " Imports "


#End Region

Namespace Xml
  ''' <summary>
  ''' Interface for objects that save into and load from XmlDatabaseElement.
  ''' </summary>
  Public Interface IDbNode

#Region " Methods "

    ''' <summary>
    ''' Saves the data/state of the class to the destination.
    ''' </summary>
    ''' <param name="destination">the object to save to.</param>
    ''' <param name="o">the class to save.</param>
    Sub SaveData(ByVal destination As XmlDatabaseElement, ByVal o As Object)

    ''' <summary>
    ''' Loads the data/state of the class from the source.
    ''' </summary>
    ''' <param name="source"></param>
    Sub LoadData(ByVal source As XmlDatabaseElement)

#End Region

  End Interface
End Namespace
