''' <summary>
''' Datum kinds of a levelling adjustment, the values Projdata.residentdesm takes: one known
''' station (NormalC), several known stations (NormalC), inner constraints (free network) and
''' partial inner constraints (PartialInner).
''' </summary>
Public Enum netsDesm
    Desm1 = 1
    Desm2 = 2
    freenetz = 3
    ParInner = 4
End Enum

''' <summary>
''' How a known station enters the datum, the values of Projdata.resdesmtype(i): fixed or weighted.
''' </summary>
Public Enum typDesm
    festpunkt = 1
    gewspunkt = 2
End Enum
