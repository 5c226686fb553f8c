''' <summary>
''' Holds up to five journal text lines, up to five dispute comments, a dispute code, date and time,
''' and three key fields for one financial record. Each property carries a DTOField attribute with a
''' label and, for every string here, a number. The properties are plain auto-properties, so the
''' class itself never checks a string against that number.
''' </summary>
Public Class ExtendedTextDTO

    <Prilelia.DTO.Base.Attributes.DTOField("Journal Text 1", 60)> Public Property JournalText1 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Journal Text 2", 60)> Public Property JournalText2 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Journal Text 3", 60)> Public Property JournalText3 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Journal Text 4", 60)> Public Property JournalText4 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Journal Text 5", 60)> Public Property JournalText5 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute comments 1", 30)> Public Property DisputeComment1 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute comments 2", 30)> Public Property DisputeComment2 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute comments 3", 30)> Public Property DisputeComment3 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute comments 4", 30)> Public Property DisputeComment4 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute comments 5", 30)> Public Property DisputeComment5 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute code", 2)> Public Property DisputeCode As String
    ''' <summary>
    ''' The only non-string field and the only one without a number in its attribute; Nothing means
    ''' no dispute date is held.
    ''' </summary>
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute Date")> Public Property DisputeDate As Date?
    ''' <summary>
    ''' The time is kept as a separate string rather than folded into DisputeDate, so the two must
    ''' be read together.
    ''' </summary>
    <Prilelia.DTO.Base.Attributes.DTOField("Dispute time", 8)> Public Property DisputeTime As String
    ''' <summary>
    ''' These labels use underscores and the numbers fall from 46 to 19 across the three key fields.
    ''' </summary>
    <Prilelia.DTO.Base.Attributes.DTOField("Key_Field1", 46)> Public Property KeyField1 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Key_Field2", 26)> Public Property KeyField2 As String
    <Prilelia.DTO.Base.Attributes.DTOField("Key_Field3", 19)> Public Property KeyField3 As String

End Class
