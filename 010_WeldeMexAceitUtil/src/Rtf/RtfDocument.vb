' Builds an RTF string from an ordered list of sections (plain text runs, tables or raw RTF) that
' share one font table, and can also read RTF back in. Callers add sections through AddText,
' AddTable, AddRichText, AddDocument or AddPicture; each one inserts at an index or appends,
' registers any new fonts in mFonts and marks the document modified. Reading RichText writes the
' header and font table, then walks the sections in order, handing text to WriteText and tables to
' WriteTable, which recurses for nested tables. Incoming RTF is cut into pieces by
' GetNextRTFPiece, which keeps a cursor and a brace nesting level in variables owned by the
' caller, so each parser here passes the same two variables through a run of calls. Font numbers
' in foreign RTF are mapped onto this document's font table by MergeFontTable before they are
' rewritten or parsed. With Option Compare Text, every string = comparison and Select Case in the
' class ignores case, so "\B" matches the bold code.
Option Compare Text
Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Imaging
Namespace Rtf
''' <summary>
''' One instance owns its font table and section list, and every Add method can grow the font table
''' as a side effect of adding content.
''' </summary>
Public Class RtfDocument

    ''' <summary>
    ''' Marks an integer setting as unset, and the writers emit no code for any font number, size or
    ''' indent equal to it. Any Index below zero, this value included, means append after the last
    ''' section.
    ''' </summary>
    Public Const VALUE_NOT_SET As Integer = -1

    ' Constants for parsing RTF markup
    Private Const RTF_HEADER As String = "\rtf1\ansi"
    ' A black foreground color allows for automatic coloring of text under Windows 98.
    ' A white-colored font was fine until the Win95 or 98 machine had palette
    ' restrictions (white turns green or some other color)
    Private Const RTF_COLOR_TABLE As String = "{\colortbl;\red0\green0\blue0;}"
    Private Const PARAGRAPH_END As String = "\par"
    Private Const PARAGRAPH_RESET As String = "\pard"
    Private Const PARAGRAPH_ALIGN_LEFT As String = "\ql"
    Private Const PARAGRAPH_ALIGN_RIGHT As String = "\qr"
    Private Const PARAGRAPH_ALIGN_CENTER As String = "\qc"
    Private Const PARAGRAPH_IN_TABLE As String = "\intbl"
    Private Const PARAGRAPH_INDENT_LEFT As String = "\li"
    Private Const PARAGRAPH_INDENT_RIGHT As String = "\ri"
    Private Const FONTTABLE_START As String = "\fonttbl"
    Private Const FONTNUMBER_START As String = "\f"
    ''' <summary>
    ''' \fs takes its size in half-points, so 10 points is written \fs20, and a parsed \fs21 is
    ''' halved to 10.5 and then rounded.
    ''' </summary>
    Private Const FONTSIZE_START As String = "\fs"
    Private Const FONT_DEFAULT As String = "\deff"
    Private Const RESET_FORMATTING As String = "\plain"
    Private Const BOLD_START As String = "\b"
    Private Const BOLD_STOP As String = "\b0"
    Private Const UNDERLINE_START As String = "\ul"
    Private Const UNDERLINE_STOP As String = "\ul0"
    Private Const ITALIC_START As String = "\i"
    Private Const ITALIC_STOP As String = "\i0"
    Private Const DEFAULT_ALIGNMENT As Integer = 1
    Private Const DEFAULT_FONT_NAME As String = "Times New Roman"
    Private Const DEFAULT_FONT_FAMILY As String = "\froman"
    Private Const DEFAULT_FONT_SIZE As Integer = 10
    Private Const BORDER_SINGLE As String = "\brdrs"
    Private Const BORDER_DOUBLE As String = "\brdrdb"
    Private Const BORDER_THICK As String = "\brdrth"
    ''' <summary>
    ''' \brdrw is followed by one of the thickness strings below, a width in twips. Single and
    ''' double borders both use 10, and thick uses 20.
    ''' </summary>
    Private Const BORDER_WIDTH As String = "\brdrw"
    Private Const BORDER_SINGLE_THICKNESS As String = "10"
    Private Const BORDER_DOUBLE_THICKNESS As String = "10"
    Private Const BORDER_THICK_THICKNESS As String = "20"
    ''' <summary>
    ''' Every row definition starts by resetting row properties, with a zero gap between cell
    ''' contents.
    ''' </summary>
    Private Const ROW_START As String = "\trowd \trgaph0"
    Private Const ROW_END As String = "\row"
    Private Const ROW_HEIGHT As String = "\trrh"
    ''' <summary>
    ''' \cellx takes the cell's right edge measured from the start of the row, not its width, so
    ''' WriteRowDefinition writes a running sum.
    ''' </summary>
    Private Const CELL_WIDTH As String = "\cellx"
    Private Const CELL_ALIGN_TOP As String = "\clvertalt"
    Private Const CELL_ALIGN_CENTER As String = "\clvertalc"
    Private Const CELL_ALIGN_BOTTOM As String = "\clvertalb"
    Private Const CELL_FIT As String = "\clfittext"
    Private Const CELL_SHADING As String = "\clshdng"
    Private Const CELL_END As String = "\cell"
    Private Const CELL_BORDER_TOP As String = "\clbrdrt"
    Private Const CELL_BORDER_LEFT As String = "\clbrdrl"
    Private Const CELL_BORDER_RIGHT As String = "\clbrdrr"
    Private Const CELL_BORDER_BOTTOM As String = "\clbrdrb"
    ''' <summary>
    ''' These nested-table codes are used only when WriteTable runs at level 2 or deeper. \itap
    ''' carries the nesting depth of each paragraph and is written for every text section.
    ''' </summary>
    Private Const NESTED_ROW_END As String = "\nestrow"
    Private Const NESTED_START_DEFINITION As String = "\nesttableprops"
    Private Const NESTED_CELL_END As String = "\nestcell"
    Private Const NESTED_LEVEL As String = "\itap"
    ''' <summary>
    ''' This includes the opening brace, so the picture group is closed by PICTURE_END.
    ''' </summary>
    Private Const PICTURE_START As String = "{\pict"
    Private Const PICTURE_PNG As String = "\pngblip"
    Private Const PICTURE_WIDTH As String = "\picw"
    Private Const PICTURE_HEIGHT As String = "\pich"
    Private Const PICTURE_GOAL_WIDTH As String = "\picwgoal"
    Private Const PICTURE_GOAL_HEIGHT As String = "\pichgoal"
    Private Const PICTURE_END As String = "}"

    ''' <summary>
    ''' Shared by every section; a section's FontNumber is an index into this collection.
    ''' </summary>
    Private mFonts As RtfFonts
    Private mSections As RtfSections
    ''' <summary>
    ''' Set by the constructor and by each Add method. Nothing in this class sets it back to False;
    ''' only the property setter can.
    ''' </summary>
    Private mIsModified As Boolean

    ''' <summary>
    ''' A new document starts with empty fonts and sections and counts as modified.
    ''' </summary>
    Public Sub New()
        mFonts = New RtfFonts
        mSections = New RtfSections
        mIsModified = True
    End Sub

    Public ReadOnly Property Fonts() As RtfFonts
        Get
            Return mFonts
        End Get
    End Property
    Public ReadOnly Property Sections() As RtfSections
        Get
            Return mSections
        End Get
    End Property
    Public Property IsModified() As Boolean
        Get
            Return mIsModified
        End Get
        Set(ByVal Value As Boolean)
            mIsModified = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts sections only, so a document that holds fonts but no sections is still empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return (mSections.Count = 0)
        End Get
    End Property
    ''' <summary>
    ''' The whole RTF is rebuilt on every read and nothing is cached. Fonts is passed to
    ''' WriteHeader, which adds a default font to mFonts when it is empty, so the first read of a
    ''' document with no fonts changes its font table.
    ''' </summary>
    Public ReadOnly Property RichText() As String
        Get
            Dim result As String
            Dim elements As New List(Of String)

            ' Write the RTF header
            elements.Add("{")
            WriteHeader(elements, Fonts)

            ' Write all of the RTF sections to the RTF string
            For int As Integer = 0 To Sections.Count - 1
                Select Case Sections(int).SectionType
                    Case SectionTypeEnum.rtfSecTypeText
                        WriteText(Sections(int), elements, 0)
                    Case SectionTypeEnum.rtfSecTypeTable
                        WriteTable(Sections(int), elements, 0)
                    Case SectionTypeEnum.rtfSecTypeRawRTF
                        elements.Add(Sections(int).Text)
                    Case Else
                        ' Do not write anything
                End Select
            Next
            ' The final paragraph mark, then the brace that matches the "{" added before the
            ' header.
            elements.Add(PARAGRAPH_END & "}")
            result = Join(elements.ToArray, String.Empty)

            Return result
        End Get
    End Property

    'Adds a block of text to the class; optional settings let you
    'add text in a given shape, size, and font.  Returns
    'the index of where the text was placed.
    Public Function AddText(ByRef Text As String, Optional ByVal Bold As ValueSettingEnum = ValueSettingEnum.rtfValueNotSet, _
            Optional ByVal Italic As ValueSettingEnum = ValueSettingEnum.rtfValueNotSet, Optional ByVal Underline As ValueSettingEnum = ValueSettingEnum.rtfValueNotSet, _
            Optional ByVal FontSize As Single = VALUE_NOT_SET, Optional ByRef FontName As String = Nothing, _
            Optional ByVal Alignment As HorizontalAlignmentEnum = HorizontalAlignmentEnum.rtfAlignNone, _
            Optional ByVal LeftIndent As Integer = VALUE_NOT_SET, _
            Optional ByVal RightIndent As Integer = VALUE_NOT_SET, _
            Optional ByVal Index As Integer = VALUE_NOT_SET) As Integer

        Dim Section As RtfSection

        ' Any negative Index, including the default, appends after the last section.
        If Index < 0 Then
            Index = mSections.Count
        End If
        ' The collection creates the section at Index and returns it, and the fields are then
        ' filled in on that returned section.
        Section = mSections.Add(Nothing, Index)
        With Section
            .Text = Text
            .Bold = Bold
            .Italic = Italic
            .Underline = Underline
            .Alignment = Alignment
            .LeftIndent = LeftIndent
            .RightIndent = RightIndent
            .SectionType = SectionTypeEnum.rtfSecTypeText
            ' Only a positive size is stored. Zero or VALUE_NOT_SET leaves the section's own
            ' FontSize as the collection created it.
            If FontSize > 0 Then .FontSize = FontSize
            ' Comparing a string to Nothing compares it to an empty string, so an empty FontName
            ' also takes the default-font branch. A name already in mFonts reuses its number,
            ' while a new name is appended and gets the last index. For example, adding "Arial" to
            ' [Times New Roman] gives font number 1.
            If FontName <> Nothing Then
                Dim i As Integer = mFonts.IndexOf(FontName)
                If i >= 0 Then
                    .FontNumber = i
                Else
                    mFonts.Add(FontName)
                    .FontNumber = mFonts.Count - 1
                End If
            Else
                .FontNumber = mFonts.DefaultFont
            End If
        End With
        mIsModified = True
        ' Returns the index the collection reports for the new section.
        AddText = Section.Index

    End Function

    'Adds a table to the class
    Public Function AddTable(ByRef Table As RtfTable, Optional ByVal Index As Integer = VALUE_NOT_SET) As Integer

        If Index < 0 Then
            Index = mSections.Count
        End If
        ' The table is stored on a new section at Index, or at the end when Index was negative.
        With mSections.Add(Nothing, Index)
            .Table = Table
            .SectionType = SectionTypeEnum.rtfSecTypeTable
            mIsModified = True
            AddTable = .Index
        End With

    End Function

    'Inserts a RTF document into the class.  Fonts in the inserted RTF
    'text are translated to fonts which currently exist in this class's
    'font array.  If TranslateMode = rtfTranslateFonts, you can perform
    'nested translations (i.e. a table with a nested table).
    Public Function AddRichText(ByRef RichText As String, ByVal TranslateMode As TranslationModeEnum, Optional ByVal Index As Integer = VALUE_NOT_SET) As Integer

        Dim CleanRTF As String
        Dim FontTable As RtfFonts
        Dim FontMap() As Integer
        Dim Sections As RtfSections
        Dim I As Integer

        If Index < 0 Then
            Index = mSections.Count
        End If
        ' In raw mode the text is stored unchanged, so its \f numbers refer to this document's
        ' font table as they stand. Empty text adds nothing, and the function then returns its
        ' default value of 0.
        If TranslateMode = TranslationModeEnum.rtfTranslateNone Then
            If Len(RichText) > 0 Then
                mIsModified = True
                With mSections.Add(Nothing, Index)
                    .Text = RichText
                    .SectionType = SectionTypeEnum.rtfSecTypeRawRTF
                    AddRichText = .Index
                End With
            End If
        Else
            'Strip any line breaks
            CleanRTF = StripLineBreaks(RichText)

            ' Input that was only line breaks, or nothing at all, adds no section and returns
            ' VALUE_NOT_SET.
            If Len(CleanRTF) = 0 Then
                AddRichText = VALUE_NOT_SET
            Else
                'Read the header information (font table)
                ReadHeaderInfo(CleanRTF, FontTable)

                'Merge the current font table with that defined in the document and
                'get the font map (maps font numbers from the file to the current font table)
                If FontTable.Count > 0 Then FontMap = MergeFontTable(FontTable)

                'Translate the RTF to rtfSection structures so we can decompose this document
                If TranslateMode = TranslationModeEnum.rtfTranslateFonts Then
                    'Reassign the font numbers
                    If FontTable.Count > 0 Then CleanRTF = ReassignFontNumbers(CleanRTF, FontMap)
                    ' Fonts mode rewrites every \fN to this document's numbering. ExtractDocument
                    ' then drops the header and the trailing paragraph mark, so the body can sit
                    ' inside this document's own braces as one raw section.
                    mIsModified = True
                    With mSections.Add(Nothing, Index)
                        .Text = ExtractDocument(CleanRTF)
                        .SectionType = SectionTypeEnum.rtfSecTypeRawRTF
                        AddRichText = .Index
                    End With
                ElseIf TranslateMode = TranslationModeEnum.rtfTranslateAll Then
                    ' All mode parses the body into text sections, each carrying its formatting
                    ' taken from the codes. Each paragraph mark becomes a separate line-feed
                    ' section.
                    Sections = TranslateRTFToSections(CleanRTF, FontMap, False)

                    'Add the sections from the translated RTF
                    Dim FirstIndex As Integer = -1
                    ' Parsed sections are placed at consecutive positions starting at Index, so
                    ' their order is kept.
                    For I = 0 To Sections.Count - 1
                        Dim Section As RtfSection = Sections(I)
                        mSections.Add(Section, Index + I)
                        ' The first inserted section's index is returned. If parsing yields no
                        ' sections, the result is -1 and mIsModified is not touched here.
                        If FirstIndex < 0 Then
                            FirstIndex = Section.Index
                            mIsModified = True
                        End If
                    Next
                    AddRichText = FirstIndex
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Copies every section of another document into this one starting at Index, adding LeftIndent
    ''' to each copy and renumbering its fonts. Returns Index, or VALUE_NOT_SET when the source has
    ''' no sections.
    ''' </summary>
    Public Function AddDocument(ByRef Document As RtfDocument, Optional ByVal LeftIndent As Integer = 0, Optional ByVal Index As Integer = VALUE_NOT_SET) As Integer

        Dim FontMap() As Integer
        Dim ReturnIndex As Integer

        If Index < 0 Then
            Index = mSections.Count
        End If

        'Create the font mapping array
        If Document.Fonts.Count > 0 Then
            ' FontMap(n) is the index in mFonts of the source's font n. For example, a source with
            ' [Arial, Courier] merged into [Arial] gives [0, 1].
            FontMap = MergeFontTable(Document.Fonts)
        End If

        'First section of inserted document will replace the current section.  We
        'keep that index so we can return it to the caller.
        ReturnIndex = CInt(IIf(Document.Sections.Count > 0, Index, VALUE_NOT_SET))

        'Add all section of the inserted document
        For i As Integer = 0 To Document.Sections.Count - 1
            ' A clone of each source section, not the source section itself, is inserted at
            ' Index+i.
            With mSections.Add(Document.Sections(i).Clone, Index + i)
                .LeftIndent = .LeftIndent + LeftIndent
                If Document.Fonts.Count > 0 Then
                    ' An unset font number is left alone, since -1 is not a valid index into
                    ' FontMap.
                    If .FontNumber <> VALUE_NOT_SET Then .FontNumber = FontMap(.FontNumber)
                    Select Case .SectionType
                        Case SectionTypeEnum.rtfSecTypeTable
                            'A different font table would require us to loop through each
                            'cell's section and change font numbers...yuck!
                            With .Table
                                ' For a table section, the section of every cell is given its
                                ' mapped font number, row by row.
                                For row As Integer = 0 To .RowCount - 1
                                    For col As Integer = 0 To .ColumnCount - 1
                                        With .Cell(row, col).Section
                                            If .FontNumber <> VALUE_NOT_SET Then .FontNumber = FontMap(.FontNumber)
                                        End With
                                    Next
                                Next
                            End With
                        Case SectionTypeEnum.rtfSecTypeRawRTF
                            ' Raw RTF has its \fN codes rewritten in the text itself.
                            .Text = ReassignFontNumbers(.Text, FontMap)
                    End Select 'SectionType
                End If
            End With
        Next
        mIsModified = True
        AddDocument = ReturnIndex

    End Function

    ''' <summary>
    ''' Embeds the bitmap as a PNG picture group, appended at the end of the document as one raw RTF
    ''' section, and returns that section's index.
    ''' </summary>
    Public Function AddPicture(ByVal bitmap As Bitmap) As Integer

        ' The goal size is the pixel size converted to twips at the resolution ToTwips reads.
        Dim sizeTwips As SizeF = ToTwips(bitmap.Size)
        Dim stream As New MemoryStream()
        ' PNG encoding matches the \pngblip code written below.
        bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png)


        Dim imageRTF As New System.Text.StringBuilder()
        With imageRTF
            .Append(PICTURE_START)
            .Append(PICTURE_PNG)
            .Append(PICTURE_GOAL_WIDTH & sizeTwips.Width)
            .Append(PICTURE_GOAL_HEIGHT & sizeTwips.Height)
            ' The hex data goes on its own lines; RTF readers skip raw line breaks inside picture
            ' data.
            .AppendLine()
            .Append(ToBase16String(stream.ToArray))
            .AppendLine(PICTURE_END)
        End With

        ' Stored without translation and with no index, so it is appended after the last section.
        Return AddRichText(imageRTF.ToString, TranslationModeEnum.rtfTranslateNone)

    End Function

    'Clears all fonts and sections from the class
    Public Sub Clear()
        ' Removes sections and fonts, and leaves IsModified as it was.
        mSections.Clear()
        mFonts.Clear()
    End Sub

    ''' <summary>
    ''' Returns an array indexed by incoming font number whose value is that font's index in mFonts,
    ''' adding any name mFonts lacks. For example, with mFonts = [Arial] and incoming fonts [Times
    ''' New Roman, Arial], Times New Roman is appended as 1 and the map is [1, 0].
    ''' </summary>
    Private Function MergeFontTable(ByRef Fonts As RtfFonts) As Integer()
        'This function merges the font table of the current document with fonts
        'which already exist in the class's font collection
        Dim FontMap(Fonts.Count - 1) As Integer

        For i As Integer = 0 To Fonts.Count - 1
            ' An incoming slot with an empty name is not added and keeps its map entry at 0.
            If Len(Fonts(i)) > 0 Then
                Dim index As Integer = mFonts.IndexOf(Fonts(i))
                If index < 0 Then
                    mFonts.Add(Fonts(i))
                    index = mFonts.Count - 1
                End If

                'Record the pointer to the real entry in the font table
                FontMap(i) = index

            End If
        Next
        Return FontMap

    End Function

    ''' <summary>
    ''' Parses RTF into a new RtfSections of text runs. Bold, italic, underline, font, size,
    ''' alignment and indents are kept as running state that each text piece copies.
    ''' IsDocumentSectionOnly treats the input as a body with no header: parsing starts at position
    ''' 1 and a closing brace is appended to RichText, which is ByRef, so the caller's string grows
    ''' too.
    ''' </summary>
    Private Function TranslateRTFToSections(ByRef RichText As String, ByRef FontMap() As Integer, Optional ByVal IsDocumentSectionOnly As Boolean = False) As RtfSections

        'This function translates RTF text to section data.
        Dim SectionData As New RtfSections
        ' FontStart serves as the cursor passed to GetNextRTFPiece, and Start as the brace nesting
        ' level.
        Dim FontStart As Integer
        Dim Start As Integer
        Dim Text As String
        Dim PieceType As PieceTypeEnum
        Dim Bold As ValueSettingEnum
        Dim Italic As ValueSettingEnum
        Dim Underline As ValueSettingEnum
        Dim FontElement As Integer
        Dim SkipCount As Integer
        Dim HAlign As HorizontalAlignmentEnum
        Dim FontSize As Integer
        Dim FontNumber As Integer
        Dim LeftIndent As Integer
        Dim RightIndent As Integer

        ' Empty input returns Nothing, not an empty collection.
        If Len(RichText) = 0 Then Exit Function

        'update variables to skip document parameters section
        Start = 1

        If IsDocumentSectionOnly Then

            FontStart = 1
            RichText = RichText & "}"

        Else

            ' Otherwise parsing begins where FindEndOfHeader says the body starts, at nesting
            ' level 1 inside the outer brace.
            FontStart = FindEndOfHeader(RichText)

        End If

        ' Unset values here make the resulting sections emit no code for them. Bold, Italic and
        ' Underline are not initialised and start at their enum's zero value.
        HAlign = HorizontalAlignmentEnum.rtfAlignNone
        FontSize = VALUE_NOT_SET
        FontNumber = VALUE_NOT_SET
        LeftIndent = VALUE_NOT_SET
        RightIndent = VALUE_NOT_SET

        Do
            'Get the next piece
            If SkipCount > 0 Then
                GetNextRTFPiece(Text, PieceType, RichText, FontStart, Start, SkipCount)
                SkipCount = 0
            Else
                GetNextRTFPiece(Text, PieceType, RichText, FontStart, Start)
            End If
            ' Code pieces only change the running state; no section is created except for \par.
            If PieceType = PieceTypeEnum.rtfTypeCode Then
                'Can be one of the following
                Select Case Text
                    Case BOLD_START
                        Bold = ValueSettingEnum.rtfValueOn
                    Case BOLD_STOP
                        Bold = ValueSettingEnum.rtfValueOff
                    Case UNDERLINE_START
                        Underline = ValueSettingEnum.rtfValueOn
                    Case UNDERLINE_STOP
                        Underline = ValueSettingEnum.rtfValueOff
                    Case ITALIC_START
                        Italic = ValueSettingEnum.rtfValueOn
                    Case ITALIC_STOP
                        Italic = ValueSettingEnum.rtfValueOff
                    ' \plain turns the three styles off and returns font and size to unset.
                    Case RESET_FORMATTING
                        Italic = ValueSettingEnum.rtfValueOff
                        Underline = ValueSettingEnum.rtfValueOff
                        Bold = ValueSettingEnum.rtfValueOff
                        FontNumber = VALUE_NOT_SET
                        FontSize = VALUE_NOT_SET
                    ' A paragraph mark becomes its own section holding a single line feed, which
                    ' WriteText turns back into \par.
                    Case PARAGRAPH_END
                        'insert a line feed
                        With SectionData.Add(Nothing, -1)
                            .Text = vbLf
                            .SectionType = SectionTypeEnum.rtfSecTypeText
                        End With
                    Case PARAGRAPH_ALIGN_LEFT
                        HAlign = HorizontalAlignmentEnum.rtfAlignLeft
                    Case PARAGRAPH_ALIGN_RIGHT
                        HAlign = HorizontalAlignmentEnum.rtfAlignRight
                    Case PARAGRAPH_ALIGN_CENTER
                        HAlign = HorizontalAlignmentEnum.rtfAlignCenter
                    ' \pard sets only left alignment here; indents parsed earlier stay in effect.
                    Case PARAGRAPH_RESET
                        HAlign = HorizontalAlignmentEnum.rtfAlignLeft
                    Case PICTURE_START
                        SkipCount = Start - 1
                    Case Else
                        ' The number after \fs is halved. \fs24 gives 12, and because CInt rounds
                        ' halves to even, \fs21 gives 10 and \fs23 gives 12.
                        If Left(Text, Len(FONTSIZE_START)) = FONTSIZE_START And IsNumeric(Mid(Text, Len(FONTSIZE_START) + 1)) Then
                            'Font size
                            FontSize = CInt(CDbl(Mid(Text, Len(FONTSIZE_START) + 1)) / 2)
                        ElseIf Left(Text, Len(FONTNUMBER_START)) = FONTNUMBER_START And IsNumeric(Mid(Text, Len(FONTNUMBER_START) + 1)) Then
                            'Font element
                            FontElement = CInt(Mid(Text, Len(FONTNUMBER_START) + 1))
                            ' The number goes through FontMap so the section refers to this
                            ' document's font table. \fonttbl also starts with \f, but "onttbl"
                            ' fails IsNumeric, and \fs is caught by the branch above.
                            FontNumber = FontMap(FontElement)
                        ElseIf Left(Text, Len(PARAGRAPH_INDENT_LEFT)) = PARAGRAPH_INDENT_LEFT And IsNumeric(Mid(Text, Len(PARAGRAPH_INDENT_LEFT) + 1)) Then
                            'Left indent
                            LeftIndent = CInt(Mid(Text, Len(PARAGRAPH_INDENT_LEFT) + 1))
                        ElseIf Left(Text, Len(PARAGRAPH_INDENT_RIGHT)) = PARAGRAPH_INDENT_RIGHT And IsNumeric(Mid(Text, Len(PARAGRAPH_INDENT_RIGHT) + 1)) Then
                            'Right indent
                            RightIndent = CInt(Mid(Text, Len(PARAGRAPH_INDENT_RIGHT) + 1))
                        End If
                End Select
            ElseIf PieceType = PieceTypeEnum.rtfTypeText Then
                ' Each text piece becomes a section carrying the current state.
                With SectionData.Add(Nothing, -1)
                    .Bold = Bold
                    .FontNumber = FontNumber
                    .FontSize = FontSize
                    .Italic = Italic
                    .Underline = Underline
                    .Text = Text
                    .Alignment = HAlign
                    .LeftIndent = LeftIndent
                    .RightIndent = RightIndent
                    .SectionType = SectionTypeEnum.rtfSecTypeText
                End With
            End If
        Loop Until PieceType = PieceTypeEnum.rtfTypeEndOfDocument

        'delete last line feed from the sections collection if present
        With SectionData.Item(SectionData.Count - 1)
            ' A trailing line feed is dropped so that the closing \par, which RichText writes
            ' itself, is not doubled when this content is written out again.
            If .Text = vbLf And .SectionType = SectionTypeEnum.rtfSecTypeText Then SectionData.RemoveAt(SectionData.Count - 1)
        End With

        'Return the section collection
        TranslateRTFToSections = SectionData

    End Function

    ''' <summary>
    ''' Reads \deffN and the font table from the top of an RTF string into a new RtfFonts. The first
    ''' loop scans pieces until \fonttbl and takes any \deffN as the default font number. BreakPos
    ''' is the nesting level, so FontTableStart holds the level at which the table opened.
    ''' </summary>
    Private Sub ReadHeaderInfo(ByRef RichText As String, ByRef Fonts As RtfFonts)
        'Read the font table
        Dim Start As Integer
        Dim FontTableStart As Integer
        Dim StopReading As Boolean
        Dim CommandText As String
        Dim BreakPos As Integer
        Dim PieceType As PieceTypeEnum
        Dim FontNumber As Integer

        Start = 1
        Fonts = New RtfFonts
        Do
            GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos)
            If PieceType = PieceTypeEnum.rtfTypeCode Then
                If CommandText = FONTTABLE_START Then
                    StopReading = True
                    FontTableStart = BreakPos
                ElseIf Left(CommandText, Len(FONT_DEFAULT)) = FONT_DEFAULT And IsNumeric(Mid(CommandText, Len(FONT_DEFAULT) + 1)) Then
                    Fonts.DefaultFont = CInt(Mid(CommandText, Len(FONT_DEFAULT) + 1))
                End If
            End If
        Loop Until StopReading = True

        ' Each \fN inside the table is followed to the next text piece, its name, which is stored
        ' at slot N with its trailing semicolon removed. For example, {\f1\froman Arial;} stores
        ' Arial at 1.
        Do
            'Get next command
            GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos)
            ' A level below the table's means its closing brace has passed, which ends the
            ' reading.
            If BreakPos < FontTableStart Then StopReading = False
            If (PieceType = PieceTypeEnum.rtfTypeCode And Left(CommandText, Len(FONTNUMBER_START)) = FONTNUMBER_START And IsNumeric(Mid(CommandText, Len(FONTNUMBER_START) + 1))) Or StopReading = False Then
                If StopReading Then
                    FontNumber = CInt(Mid(CommandText, Len(FONTNUMBER_START) + 1))
                    'Look for the font name
                    Do
                        'Get next piece
                        GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos)
                        If BreakPos < FontTableStart Then StopReading = False
                    Loop Until PieceType = PieceTypeEnum.rtfTypeText Or StopReading = False
                    If StopReading Then
                        'Clean up the font name
                        If Right(CommandText, 1) = ";" Then CommandText = Left(CommandText, Len(CommandText) - 1)
                        Fonts.Insert(FontNumber, CommandText)
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            End If
        Loop

    End Sub

    ''' <summary>
    ''' Rewrites every \fN in RichText to \f followed by FontMap(N), editing RichText in place (it
    ''' is ByRef) and returning it. The level starts at 0, so the outer brace brings it to 1 and the
    ''' matching closing brace ends the walk.
    ''' </summary>
    Private Function ReassignFontNumbers(ByRef RichText As String, ByRef FontMap() As Integer) As String
        Dim CommandText As String
        Dim PieceType As PieceTypeEnum
        Dim BreakPos As Integer
        Dim Start As Integer
        Dim i As Integer
        Dim Length As Integer
        Dim FontNumber As Integer

        'Change the font numbers
        Start = 1
        Length = Len(FONTNUMBER_START)
        Do
            GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos)
            ' \fs20 and \fonttbl start with \f too, but what follows is not numeric, so they are
            ' left alone.
            If PieceType = PieceTypeEnum.rtfTypeCode AndAlso Left(CommandText, Length) = FONTNUMBER_START AndAlso IsNumeric(Mid(CommandText, Length + 1)) Then
                'Get the new font number
                FontNumber = CInt(Mid(CommandText, Length + 1))
                i = FontMap(FontNumber)
                ' When the new piece has a different length, ReplaceRTFPiece moves Start to match.
                ' For example, \f1 becoming \f12 pushes the cursor one place right, so the walk
                ' resumes after the new text.
                ReplaceRTFPiece(RichText, Start, CommandText, FONTNUMBER_START & i)
            End If
        Loop Until PieceType = PieceTypeEnum.rtfTypeEndOfDocument
        Return RichText

    End Function

    ''' <summary>
    ''' Returns the body of an RTF document: everything after the header, prefixed with \pard\plain
    ''' so earlier paragraph and character settings don't carry into it, and cut before the final
    ''' paragraph mark and closing brace.
    ''' </summary>
    Private Function ExtractDocument(ByRef RichText As String) As String

        ExtractDocument = (PARAGRAPH_RESET & "\plain") & Mid(RichText, FindEndOfHeader(RichText))

        ' i is the position of the last closing brace and MarkerPos that of the last \par.
        Dim i As Integer = InStrRev(ExtractDocument, "}")
        Dim MarkerPos As Integer = InStrRev(ExtractDocument, PARAGRAPH_END)
        Dim [Char] As String
        ' If only spaces or line breaks lie between that \par and the brace, the cut is made at
        ' the \par; any other character moves the cut to the brace. For example, "...Hello\par }"
        ' gives "...Hello", while "...\par Hello}" gives "...\par Hello". A last match inside
        ' \pard sees "d" and also cuts at the brace.
        For int As Integer = Len(PARAGRAPH_END) + MarkerPos To i - 1
            [Char] = Mid(ExtractDocument, int, 1)
            If Not ([Char] = " " Or [Char] = vbCr Or [Char] = vbLf) Then
                MarkerPos = i
                Exit For
            End If
        Next

        ExtractDocument = Left(ExtractDocument, MarkerPos - 1)

    End Function

    ''' <summary>
    ''' Writes \rtf1\ansi, the default font, the font table, a one-entry color table and the
    ''' starting font and size. Each font is written with its list index as its number and the
    ''' \froman family, for example {\f0\froman Times New Roman;}. Fonts is the live collection, so
    ''' a default font added when it is empty stays in the document.
    ''' </summary>
    Private Sub WriteHeader(ByRef RtfList As List(Of String), ByRef Fonts As RtfFonts)
        RtfList.Add(RTF_HEADER & " ")

        If Fonts.Count = 0 Then
            'Create a default font entry
            Fonts.Add(DEFAULT_FONT_NAME)
            Fonts.DefaultFont = Fonts.Count - 1
        End If

        RtfList.Add(FONT_DEFAULT & Fonts.DefaultFont)
        RtfList.Add("{" & FONTTABLE_START)
        For FontIndex As Integer = 0 To Fonts.Count - 1
            RtfList.Add("{" & FONTNUMBER_START & FontIndex & DEFAULT_FONT_FAMILY & " " & Fonts(FontIndex) & ";}")
        Next
        RtfList.Add("}")
        ' Added Black Color Table for Windows 98's text is green issue.
        RtfList.Add(RTF_COLOR_TABLE)
        ' Starts the body in the default font at DEFAULT_FONT_SIZE doubled to half-points, giving
        ' \fs20.
        RtfList.Add(FONTNUMBER_START & Fonts.DefaultFont & FONTSIZE_START & (DEFAULT_FONT_SIZE * 2))

    End Sub

    ''' <summary>
    ''' Appends one text section: format codes for each setting that is set, then alignment, indents
    ''' and nesting level, then the text with RTF's special characters escaped.
    ''' </summary>
    Private Sub WriteText(ByRef Section As RtfSection, ByRef RtfList As List(Of String), Optional ByVal NestedLevel As Integer = 0)
        Dim FontSet As Boolean
        Dim Piece As String
        Dim StartPos As Integer
        Dim FontStartPos As Integer

        With Section
            'Write font information
            If .FontNumber <> VALUE_NOT_SET Then
                RtfList.Add(FONTNUMBER_START & .FontNumber)
                FontSet = True
            End If
            If .FontSize <> VALUE_NOT_SET Then
                ' The size is doubled to half-points and rounded, so 10.5 points gives \fs21.
                RtfList.Add(FONTSIZE_START & System.Math.Round(.FontSize * 2, 0))
                FontSet = True
            End If
            If .Bold <> ValueSettingEnum.rtfValueNotSet Then
                If .Bold = ValueSettingEnum.rtfValueOn Then
                    RtfList.Add(BOLD_START)
                Else
                    RtfList.Add(BOLD_STOP)
                End If
                FontSet = True
            End If
            If .Italic <> ValueSettingEnum.rtfValueNotSet Then
                If .Italic = ValueSettingEnum.rtfValueOn Then
                    RtfList.Add(ITALIC_START)
                Else
                    RtfList.Add(ITALIC_STOP)
                End If
                FontSet = True
            End If
            If .Underline <> ValueSettingEnum.rtfValueNotSet Then
                If .Underline = ValueSettingEnum.rtfValueOn Then
                    RtfList.Add(UNDERLINE_START)
                Else
                    RtfList.Add(UNDERLINE_STOP)
                End If
                FontSet = True
            End If
            ' The space ends the last control word so the text after it is not read as part of
            ' that word.
            If FontSet Then RtfList.Add(" ")

            Select Case .Alignment
                Case HorizontalAlignmentEnum.rtfAlignLeft
                    RtfList.Add(PARAGRAPH_ALIGN_LEFT & " ")
                Case HorizontalAlignmentEnum.rtfAlignRight
                    RtfList.Add(PARAGRAPH_ALIGN_RIGHT & " ")
                Case HorizontalAlignmentEnum.rtfAlignCenter
                    RtfList.Add(PARAGRAPH_ALIGN_CENTER & " ")
            End Select

            If .LeftIndent <> VALUE_NOT_SET Then RtfList.Add(PARAGRAPH_INDENT_LEFT & .LeftIndent)
            If .RightIndent <> VALUE_NOT_SET Then RtfList.Add(PARAGRAPH_INDENT_RIGHT & .RightIndent)

            ' \intbl marks the paragraph as table content; it is written only when WriteTable
            ' passes a level.
            If NestedLevel > 0 Then RtfList.Add(PARAGRAPH_IN_TABLE)

            ' \itap is always written, with 0 outside tables.
            RtfList.Add(NESTED_LEVEL & NestedLevel & " ")

            ' StartPos walks the text one character at a time, and FontStartPos counts the
            ' characters since the last flush. On LF, {, } or \ the run before it is flushed with
            ' a replacement: LF becomes \par and the others get a backslash. For example, "a{b"
            ' writes "a\{", and then "b" after the loop.
            Do
                StartPos = StartPos + 1
                FontStartPos = FontStartPos + 1
                Piece = Mid(.Text, StartPos, 1)
                'Search for line feeds; these are a
                'special case since RTF uses \par
                If Piece = vbLf Then
                    RtfList.Add(Mid(.Text, StartPos - FontStartPos + 1, FontStartPos - 1) & PARAGRAPH_END & " ")
                    FontStartPos = 0
                ElseIf Piece = "{" Then
                    RtfList.Add(Mid(.Text, StartPos - FontStartPos + 1, FontStartPos - 1) & "\{")
                    FontStartPos = 0
                ElseIf Piece = "}" Then
                    RtfList.Add(Mid(.Text, StartPos - FontStartPos + 1, FontStartPos - 1) & "\}")
                    FontStartPos = 0
                ElseIf Piece = "\" Then
                    RtfList.Add(Mid(.Text, StartPos - FontStartPos + 1, FontStartPos - 1) & "\\")
                    FontStartPos = 0
                End If
            Loop Until StartPos >= Len(.Text)
            ' This flushes whatever run remains after the last special character.
            RtfList.Add(Mid(.Text, StartPos - FontStartPos + 1, FontStartPos))

        End With

    End Sub

    ''' <summary>
    ''' Writes each row's cells and recurses for tables inside cells. Level 1, also used when called
    ''' with 0, puts the row definition before the cells, ends cells with \cell and ends rows with
    ''' \row. Deeper levels end cells with \nestcell and put the definition after the cells, inside
    ''' {\*\nesttableprops ... \nestrow}, the order RTF's nested-table syntax uses.
    ''' </summary>
    Private Sub WriteTable(ByRef Section As RtfSection, ByRef RtfList As List(Of String), Optional ByVal NestedLevel As Integer = 0)

        If NestedLevel = 0 Then NestedLevel = 1
        Dim Table As RtfTable = Section.Table
        For row As Integer = 0 To Table.RowCount - 1

            'Write out the table structure for this row only if the table is not nested
            'within another table
            If NestedLevel = 1 Then WriteRowDefinition(Table, row, RtfList, NestedLevel)

            'Write each column
            For col As Integer = 0 To Table.ColumnCount - 1
                ' Indexing the table by row and column yields the cell whose Section and borders
                ' are read below.
                With Table(row, col)
                    'Write out the cell contents
                    If Not .Section Is Nothing Then
                        Select Case .Section.SectionType
                            Case SectionTypeEnum.rtfSecTypeText
                                WriteText(.Section, RtfList, NestedLevel)
                            ' A cell holding a table writes the inner table one level deeper, then
                            ' writes that same section's text at the current level.
                            Case SectionTypeEnum.rtfSecTypeTable
                                WriteTable(.Section, RtfList, NestedLevel + 1)
                                WriteText(.Section, RtfList, NestedLevel)
                            Case SectionTypeEnum.rtfSecTypeRawRTF
                                RtfList.Add(.Section.Text)
                        End Select
                    End If

                    'End the cell contents
                    If NestedLevel = 1 Then
                        RtfList.Add(CELL_END & " ")
                    Else
                        RtfList.Add(NESTED_CELL_END & " ")
                    End If
                End With
            Next
            If NestedLevel = 1 Then
                RtfList.Add(ROW_END & " ")
            Else
                RtfList.Add("{\*" & NESTED_START_DEFINITION & " ")
                WriteRowDefinition(Table, row, RtfList, NestedLevel)
                RtfList.Add(NESTED_ROW_END & "} ")
            End If
        Next

        ' \pard resets paragraph properties, \intbl included, so sections written after the table
        ' are not inside it.
        RtfList.Add("\pard ")

    End Sub

    ''' <summary>
    ''' Writes the \trowd definition of one row: its height, then for each cell the vertical
    ''' alignment, borders, shading, fit flag and right edge.
    ''' </summary>
    Private Sub WriteRowDefinition(ByRef Table As RtfTable, ByVal RowIndex As Integer, ByRef RtfList As List(Of String), Optional ByVal NestedLevel As Integer = 0)
        Dim CellAlignment As String

        RtfList.Add(ROW_START)

        'Always write the row height...kind of what justifies interrupting an
        'RTF stream to places a table anyway
        RtfList.Add(ROW_HEIGHT & Table.RowHeight(RowIndex) & " ")

        Dim RightBoundary As Integer = 0

        'Write each column
        For col As Integer = 0 To Table.ColumnCount - 1
            With Table(RowIndex, col)
                Select Case .Alignment
                    Case VerticalAlignmentEnum.rtfVAlignTop
                        CellAlignment = CELL_ALIGN_TOP
                    Case VerticalAlignmentEnum.rtfVAlignCenter
                        CellAlignment = CELL_ALIGN_CENTER
                    Case VerticalAlignmentEnum.rtfVAlignBottom
                        CellAlignment = CELL_ALIGN_BOTTOM
                    Case Else
                        CellAlignment = Nothing
                End Select

                ' The alignment is Nothing when none is set, which Join treats as an empty string.
                RtfList.Add(CellAlignment)

                'Top
                If .TopBorder = BorderTypeEnum.rtfBorderNotSet Then
                    If RowIndex = 0 Then
                        RtfList.Add(CELL_BORDER_TOP & GetBorderString(.TopBorder) & " ")
                    Else
                        RtfList.Add(CELL_BORDER_TOP & GetBorderString(Table(RowIndex - 1, col).BottomBorder) & " ")
                    End If
                Else
                    RtfList.Add(CELL_BORDER_TOP & GetBorderString(.TopBorder) & " ")
                End If

                'Left
                If .LeftBorder = BorderTypeEnum.rtfBorderNotSet Then
                    If col = 0 Then
                        RtfList.Add(CELL_BORDER_LEFT & GetBorderString(.LeftBorder) & " ")
                    Else
                        RtfList.Add(CELL_BORDER_LEFT & GetBorderString(Table(RowIndex, col - 1).RightBorder) & " ")
                    End If
                Else
                    RtfList.Add(CELL_BORDER_LEFT & GetBorderString(.LeftBorder) & " ")
                End If

                'Bottom
                If RowIndex = Table.RowCount - 1 Then
                    If Not .BottomBorder = BorderTypeEnum.rtfBorderNone Then
                        RtfList.Add(CELL_BORDER_BOTTOM & GetBorderString(.BottomBorder) & " ")
                    End If
                End If

                'Right
                If col = Table.ColumnCount - 1 Then
                    If Not .RightBorder = BorderTypeEnum.rtfBorderNone Then
                        RtfList.Add(CELL_BORDER_RIGHT & GetBorderString(.RightBorder) & " ")
                    End If
                End If

                'Add shading to the cell
                If .Shading > 0 Then
                    ' Shading is scaled by 100 and rounded, so 0.25 gives \clshdng25.
                    RtfList.Add(CELL_SHADING & System.Math.Round(.Shading * 100, 0))
                End If

                If .FitToCell Then RtfList.Add(CELL_FIT)
                ' The width comes from Math.AutoPositive applied to the column width and 800.
                ' RightBoundary accumulates so that \cellx gets each cell's right edge: if the
                ' widths come out as 2000 and 3000, the codes are \cellx2000 then \cellx5000.
                Dim CellWidth As Integer = Math.AutoPositive(New Integer() {Table.ColumnWidth(col), 800})
                RightBoundary = RightBoundary + CellWidth
                RtfList.Add(CELL_WIDTH & RightBoundary & " ")
            End With
        Next

    End Sub

    ''' <summary>
    ''' NotSet is written the same as a single border. None and any other value give Nothing, so the
    ''' caller's border code is written with no style after it.
    ''' </summary>
    Private Function GetBorderString(ByVal BorderType As BorderTypeEnum) As String
        Select Case BorderType
            Case BorderTypeEnum.rtfBorderSingle
                Return BORDER_SINGLE & BORDER_WIDTH & BORDER_SINGLE_THICKNESS
            Case BorderTypeEnum.rtfBorderDouble
                Return BORDER_DOUBLE & BORDER_WIDTH & BORDER_DOUBLE_THICKNESS
            Case BorderTypeEnum.rtfBorderThick
                Return BORDER_THICK & BORDER_WIDTH & BORDER_THICK_THICKNESS
            Case BorderTypeEnum.rtfBorderNotSet
                Return BORDER_SINGLE & BORDER_WIDTH & BORDER_SINGLE_THICKNESS
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Returns the position in RichText where the body starts after the font table, or 1 when no
    ''' table is found. The loop jumps from brace to brace down to level 2 and reads pieces there
    ''' until \fonttbl. The call at SearchLevel 1 then skips to where the level falls back to 1,
    ''' past the table's closing brace, and reads the next piece.
    ''' </summary>
    Private Function FindEndOfHeader(ByRef RichText As String) As Integer
        Dim CommandText As String
        Dim PieceType As PieceTypeEnum
        Dim Start As Integer
        Dim BreakPos As Integer

        'Search at nesting level 2 to skip the first bracket at
        'the beginning of the document
        Start = 1
        Do
            GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos, 2)
        Loop Until CommandText = FONTTABLE_START Or PieceType = PieceTypeEnum.rtfTypeEndOfDocument

        'Find the end of the font table tag
        GetNextRTFPiece(CommandText, PieceType, RichText, Start, BreakPos, 1)
        ' Subtracting that piece's length moves the result back to where the piece's text starts.
        Start = Start - Len(CommandText)

        'If we didn't reach the end of the document, then return the
        'start position...otherwise return 1
        If Not PieceType = PieceTypeEnum.rtfTypeEndOfDocument Then
            Return Start
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Reads one piece at Cursor and advances Cursor past it, updating NestedLevel as braces pass;
    ''' both values belong to the caller and must be carried between calls. Braces and bare words
    ''' are consumed and reading goes on recursively, so a call returns only a text piece, a code or
    ''' an end marker.
    ''' </summary>
    Private Sub GetNextRTFPiece(ByRef Piece As String, ByRef PieceType As PieceTypeEnum, ByRef RichText As String, ByRef Cursor As Integer, ByRef NestedLevel As Integer, Optional ByVal SearchLevel As Integer = 0)
        'This function gets the next 'piece' of an RTF string.  An RTF
        'command is in the form of "\<command>".  In addition to text pieces,
        'this function extracts any tags: "\b", "\b0", "\fs20", etc.
        'Escaped special characters are returned as text.
        Dim Delimiter As String
        Dim PieceLength As Integer
        Dim NextChar As String

        'Search level indicates if searches are to be limited
        'to a given nesting level
        If SearchLevel > 0 And SearchLevel <> NestedLevel Then
            Do
                'Look for level changes
                Dim Brace1 As Integer = InStr(Cursor, RichText, "{")
                Dim Brace2 As Integer = InStr(Cursor, RichText, "}")
                If Brace1 < Brace2 And Brace1 <> 0 Then
                    'Found an opening brace
                    Cursor = Brace1 + 1
                    NestedLevel = NestedLevel + 1
                ElseIf Brace2 <> 0 Then
                    'Found a closing brace
                    Cursor = Brace2 + 1
                    NestedLevel = NestedLevel - 1
                Else
                    'Shouldn't be called
                    Piece = Nothing
                    PieceType = PieceTypeEnum.rtfTypeEndOfDocument
                    Exit Sub
                End If
            Loop Until NestedLevel = SearchLevel
        End If

        'Figure out what to do with the next character
        NextChar = Mid(RichText, Cursor, 1)
        Cursor = Cursor + 1

        If NextChar = "}" Then
            'Make a note of the nesting level
            NestedLevel = NestedLevel - 1

            'If the nesting level is less than or equal to 0, then
            'we need to return nothing since we've reached the end
            'of RTF document
            If NestedLevel <= 0 Then
                Piece = Nothing
                PieceType = PieceTypeEnum.rtfTypeEndOfDocument
                Exit Sub
            End If
            'We're looking for the end of a section.  If the SearchLevel
            'is greater than zero, then we've reached a "return" location
            'where we should interrupt nested parsing and return what we've
            'gathered so far
            If SearchLevel > 0 Then
                Piece = Nothing
                PieceType = PieceTypeEnum.rtfTypeEndOfLevel
                Exit Sub
            End If

            'If this is the end of a cell or another nested section, then
            'continue with the next piece
            GetNextRTFPiece(Piece, PieceType, RichText, Cursor, NestedLevel, 0)

        ElseIf NextChar = "{" Then
            'Increment the nesting level so we know when we've reached
            'the end of the document
            NestedLevel = NestedLevel + 1
            GetNextRTFPiece(Piece, PieceType, RichText, Cursor, NestedLevel, SearchLevel)
        ElseIf NextChar = " " Then
            'Look forward for the next marker.  If the next marker
            'is non-existent or found immediately, then assume that
            'we have a command word.
            PieceLength = GetDelimiterAndPieceLength(RichText, Cursor, Delimiter)
            ' A space ends a control word, and the text after it up to the next \, { or } is one
            ' piece, inner spaces included: " Hello world\par" gives "Hello world". A space
            ' directly before a delimiter yields nothing, and reading goes on.
            If PieceLength = 0 And (Delimiter = "\" Or Delimiter = "}" Or Delimiter = "{") Then
                'Command word...look again for the next piece
                GetNextRTFPiece(Piece, PieceType, RichText, Cursor, NestedLevel, SearchLevel)
            Else
                'Return this text piece
                PieceType = PieceTypeEnum.rtfTypeText
                Piece = Mid(RichText, Cursor, PieceLength)
                Cursor = Cursor + PieceLength
            End If
        ElseIf NextChar = "\" Then
            'Look forward for the next marker.  We should find the
            'marker immediately unless this is a special character
            PieceLength = GetDelimiterAndPieceLength(RichText, Cursor, Delimiter, StopAtSpaces:=True)
            ' A \, { or } right after the backslash is an escape. The piece is then returned as
            ' text that starts at the escaped character and runs to the next delimiter, so
            ' "\{abc\par" gives "{abc".
            If PieceLength = 0 And (Delimiter = "\" Or Delimiter = "{" Or Delimiter = "}") Then
                PieceLength = GetDelimiterAndPieceLength(RichText, Cursor + 1, Delimiter)
                'This is a special character...return the special
                'character with the slash instead of a formatting code
                PieceLength = PieceLength + 1
                PieceType = PieceTypeEnum.rtfTypeText
                Piece = Mid(RichText, Cursor, PieceLength)
                Cursor = Cursor + PieceLength
            Else
                'This is the start of a format code
                PieceType = PieceTypeEnum.rtfTypeCode
                Piece = Mid(RichText, Cursor - 1, PieceLength + 1)
                Cursor = Cursor + PieceLength
            End If
        Else
            'Must be the name of a font or color table.  Just ignore these
            PieceLength = GetDelimiterAndPieceLength(RichText, Cursor, Delimiter, StopAtSpaces:=True)
            Cursor = Cursor + PieceLength
            GetNextRTFPiece(Piece, PieceType, RichText, Cursor, NestedLevel, SearchLevel)
        End If

    End Sub

    ''' <summary>
    ''' Counts characters from StartPosition up to the first \ (92), { (123) or } (125), or up to a
    ''' space (32) when StopAtSpaces is set, and returns that count. Delimiter receives the stopping
    ''' character, or Nothing when the text ends first. For example, from position 1 "ab c\x" gives
    ''' 4 and "\", or 2 and " " with StopAtSpaces.
    ''' </summary>
    Private Function GetDelimiterAndPieceLength(ByRef RichText As String, ByVal StartPosition As Integer, ByRef Delimiter As String, Optional ByVal StopAtSpaces As Boolean = False) As Integer
        Dim TextLength As Integer
        Dim Length As Integer
        Dim Done As Boolean
        Dim Position As Integer
        Dim Code As Integer
        TextLength = Len(RichText)
        Position = StartPosition
        Done = False
        Do While Not Done And Position <= TextLength
            Code = AscW(Mid(RichText, Position, 1))
            Select Case Code
                Case 32
                    'Space
                    If Not StopAtSpaces Then
                        Length = Length + 1
                    Else
                        Done = True
                    End If
                Case 92, 123, 125
                    'Exit on slash, opening and closing brace
                    Done = True
                Case Else
                    Length = Length + 1
            End Select
            Position = Position + 1
        Loop
        If Done Then
            Delimiter = ChrW(Code)
        Else
            Delimiter = Nothing
        End If
        GetDelimiterAndPieceLength = Length

    End Function

    ''' <summary>
    ''' Removes every CR and LF, so the parser sees one continuous line and raw line breaks never
    ''' reach a piece.
    ''' </summary>
    Private Function StripLineBreaks(ByRef RichText As String) As String
        StripLineBreaks = Replace(RichText, vbCr, Nothing)
        StripLineBreaks = Replace(StripLineBreaks, vbLf, Nothing)
    End Function

    ''' <summary>
    ''' Cursor is the position just after OldPiece. When the lengths are equal, the Mid statement
    ''' overwrites the piece in place. Otherwise the string is rebuilt and Cursor is shifted by the
    ''' length difference so it still points just after the new piece.
    ''' </summary>
    Private Sub ReplaceRTFPiece(ByRef RichText As String, ByRef Cursor As Integer, ByRef OldPiece As String, ByRef NewPiece As String)
        Dim start As Integer = Cursor - Len(OldPiece)
        If Len(OldPiece) = Len(NewPiece) Then
            Mid(RichText, start, Len(OldPiece)) = NewPiece
        Else
            RichText = Left(RichText, start - 1) & NewPiece & Mid(RichText, Cursor)
            Cursor = Cursor + (Len(NewPiece) - Len(OldPiece))
        End If
    End Sub

    Private Function ToBase16String(ByVal data As IList(Of Byte)) As String

        Dim str As New StringBuilder()

        For i As Integer = 0 To data.Count - 1

            ' Each byte becomes two lowercase hex digits, with a line break before every 60th byte
            ' after the first, giving lines of 120 characters.
            If i Mod 60 = 0 AndAlso Not i = 0 Then str.AppendLine()
            str.AppendFormat("{0:x2}", data(i))

        Next

        Return str.ToString

    End Function

    Private Function ToTwips(ByVal pixels As Size) As SizeF

        ' The pixel density is the resolution reported by a Graphics object made from a new 1x1
        ' bitmap.
        Using bm As New Bitmap(1, 1)
            Using g As Graphics = Graphics.FromImage(bm)

                Return New SizeF(ToTwips(pixels.Width, g.DpiX), _
                                 ToTwips(pixels.Height, g.DpiY))

            End Using
        End Using

    End Function

    Private Function ToTwips(ByVal pixels As Integer, ByVal dpi As Single) As Single

        ' A twip is 1/20 of a point and an inch is 72 points, so twips = pixels / dpi × 1440. At
        ' 96 dpi, 100 pixels give 1500 twips.
        Return CSng((pixels / dpi) * (72.0 * 20))

    End Function

End Class
End Namespace
