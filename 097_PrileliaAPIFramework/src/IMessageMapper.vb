Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework.Validation

''' <summary>
''' Defines methods to create <see cref="ErrorMessageDTO">ErrorMessageDTO</see>
''' </summary>
''' <remarks></remarks>
Public Interface IMessageMapper

    ''' <summary>
    ''' Create and populate a <see cref="ErrorMessageDTO">ErrorMessageDTO</see>
    ''' object.
    ''' </summary>
    ''' <param name="dtoError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CreateErrorDTO(ByVal dtoError As DTOErrorMessage) As ErrorMessageDTO

    ''' <summary>
    ''' Create and populate a <see cref="ErrorMessageDTO">ErrorMessageDTO</see>
    ''' object. This create messge map error code but
    ''' field name
    ''' </summary>
    ''' <param name="dtoError">DTOErrorMessage object to build error message</param>
    ''' <returns>ErrorMessageDTO containing error message based on error code</returns>
    ''' <remarks></remarks>
    Function CreateErrorDTOWithoutMessageMap(ByVal dtoError As DTOErrorMessage) As ErrorMessageDTO

    ''' <summary>
    ''' Maps parameterized Error Code to a corresponding message.
    ''' <list type="number">
    ''' <item> Retrieves MessageTemplate ErrorCode contained in the Messages.xml file </item>
    ''' <item> Retrieves Parameters from Messages.xml. </item>
    ''' <item> Replaces Parameter tokens with values contained in each parameters subelement. </item>
    ''' <item> Populates the ErrorMessageDTO.Message with the resulting formatted string. </item>
    ''' </list>
    ''' </summary>
    ''' <param name="messageDTO"></param>
    ''' <remarks></remarks>
    Sub MapErrorMessage(ByVal messageDTO As ErrorMessageDTO)
End Interface
