Imports System.Xml

''' <summary>
''' Holds descriptive metadata for a session file and round-trips it through an XML document rooted
''' at ace_session_file: WriteXML emits every field in a fixed order, and ReadXML fills fields from
''' whichever child elements exist.
''' </summary>
Public Class FileSummary
   Private mFileVersion As String 'the version of the file format
   Private mAceVersion As String  'the version of the aces that created the file
   Private mSubject As String     'subject
   Private mAuthor As String      'the author of the file
   Private mKeywords As String    'keywords (used for file searches)
   ''' <summary>
   ''' Defaults to the moment the object is constructed; ReadXML overwrites it only when a
   ''' time_created element is present.
   ''' </summary>
   Private mTimeCreated As DateTime = DateTime.Now  'the system time at which the file's summary was created
   ''' <summary>
   ''' Stays DateTime.MinValue until set, and WriteXML writes it out even then.
   ''' </summary>
   Private mLastModified As DateTime 'the time at which the file's was last saved.
   Private mComments As String


   Public Property FileVersion() As String
      Get
            Return mFileVersion
         End Get
         Set(ByVal vNewValue As String)
            mFileVersion = vNewValue
         End Set
   End Property

   Public Property AceVersion() As String
      Get
            Return mAceVersion
         End Get
         Set(ByVal vNewValue As String)
            mAceVersion = vNewValue
         End Set
   End Property

   Public Property Subject() As String
      Get
            Return mSubject
         End Get
         Set(ByVal vNewValue As String)
            mSubject = vNewValue
         End Set
   End Property

   Public Property Author() As String
      Get
            Return mAuthor
         End Get
         Set(ByVal vNewValue As String)
            mAuthor = vNewValue
         End Set
   End Property

   Public Property Keywords() As String
      Get
            Return mKeywords
         End Get
         Set(ByVal vNewValue As String)
            mKeywords = vNewValue
         End Set
   End Property

   Public Property TimeCreated() As DateTime
      Get
            Return mTimeCreated
         End Get
         Set(ByVal vNewValue As DateTime)
            mTimeCreated = vNewValue
         End Set
   End Property

   Public Property LastModified() As DateTime
      Get
            Return mLastModified
         End Get
         Set(ByVal vNewValue As DateTime)
            mLastModified = vNewValue
         End Set
   End Property

   Public Property Comments() As String
      Get
            Return mComments
         End Get
         Set(ByVal vNewValue As String)
            mComments = vNewValue
         End Set
   End Property

   ''' <summary>
   ''' Creates or overwrites targetFileName with a single root element holding eight children; the
   ''' date fields go through WriteValue so they are written in XML date-time form rather than a
   ''' culture-specific string.
   ''' </summary>
   Public Sub WriteXML(ByVal targetFileName As String)

      Dim file As XmlWriter = XmlWriter.Create(targetFileName)

      file.WriteStartElement("ace_session_file")

      file.WriteElementString("file_version", FileVersion)

      file.WriteElementString("ace_version", AceVersion)

      file.WriteElementString("subject", Subject)

      file.WriteElementString("author", Author)

      file.WriteElementString("keywords", Keywords)

      file.WriteStartElement("time_created")
      file.WriteValue(TimeCreated)
      file.WriteEndElement()

      file.WriteStartElement("last_modified")
      file.WriteValue(LastModified)
      file.WriteEndElement()

      file.WriteElementString("comments", Comments)

      file.WriteEndElement()


      ' Closing flushes the buffered XML and releases the file; until this runs the document on
      ' disk may be incomplete.
      file.Close()
   End Sub

   ''' <summary>
   ''' Returns False when the root element or its ace_version child is missing; both checks happen
   ''' before any property is assigned, so a False result leaves the object untouched, while every
   ''' other element is optional and an absent one keeps the current value.
   ''' </summary>
   Public Function ReadXML(ByVal stream As System.IO.Stream) As Boolean
      Dim doc As New XmlDocument()
      ' With no resolver the document cannot fetch external DTDs or entities while loading.
      doc.XmlResolver = Nothing
      doc.Load(stream)

      ' A bare name evaluated against the document matches only a root element of that name, and
      ' the later lookups match only direct children of that root.
      Dim session_file As XmlNode = doc.SelectSingleNode("ace_session_file")

      If session_file Is Nothing Then Return False

 
      Dim child As XmlNode = session_file.SelectSingleNode("ace_version")
      If child Is Nothing Then Return False
      AceVersion = child.InnerText

      child = session_file.SelectSingleNode("file_version")
      If Not child Is Nothing Then FileVersion = child.InnerText

      child = session_file.SelectSingleNode("subject")
      If Not child Is Nothing Then Subject = child.InnerText

      child = session_file.SelectSingleNode("author")
      If Not child Is Nothing Then Author = child.InnerText

      child = session_file.SelectSingleNode("keywords")
      If Not child Is Nothing Then Keywords = child.InnerText

      child = session_file.SelectSingleNode("time_created")
      ' The text becomes a DateTime through VB's implicit string-to-date conversion; text it
      ' cannot convert throws out of ReadXML instead of producing False.
      If Not child Is Nothing Then TimeCreated = child.InnerText

      child = session_file.SelectSingleNode("last_modified")
      If Not child Is Nothing Then LastModified = child.InnerText

      child = session_file.SelectSingleNode("comments")
      If Not child Is Nothing Then Comments = child.InnerText

      Return True
   End Function

End Class
