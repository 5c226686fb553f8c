' Error codes for purchase order receipts, numbered consecutively from &H80040FA0 up to
' &H80040FB1.
Namespace Receipts
  Public Enum PORErrors
    ''' <summary>
    ''' The high bit is set, so as VB Integer literals these values are negative.
    ''' </summary>
    errPORNotLicensed = &H80040FA0
    errPORSupplierInvalid = &H80040FA1
    errPOROrderNoInvalid = &H80040FA2
    errPOROrderWrongStatus = &H80040FA3
    errPOROrderNotForSupplier = &H80040FA4
    errPOROrderLineNotFound = &H80040FA5
    errPORRecMoreThanOut = &H80040FA6
    errPORNoBinNumber = &H80040FA7
    errPORInvalidBinNumber = &H80040FA8
    errPORGeneralError = &H80040FA9
    errPORInvalidSystemKeys = &H80040FAA
    errPORPriceNotAllowed = &H80040FAB
    errPORCallOrder = &H80040FAC
    errPORRecQtyInvalidDecPlaces = &H80040FAD
    errPOROrderLineWrongType = &H80040FAE
    errPOROrderLineComplete = &H80040FAF
    errPOROrderLineAlreadyNoMore = &H80040FB0
    ''' <summary>
    ''' The last code is 17 above the first; continue the sequence to keep codes unique.
    ''' </summary>
    errPORLineTotalError = &H80040FB1

  End Enum
End Namespace
