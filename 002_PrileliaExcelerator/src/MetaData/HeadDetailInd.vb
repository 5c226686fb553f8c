' Header is 0 and None is 3, so an unset HeadDetailInd is Header, not None.
Namespace Prilelia.Excelerator.MetaData
Public Enum HeadDetailInd
    Header
    Detail
    HeaderDetail
    None

End Enum
End Namespace
