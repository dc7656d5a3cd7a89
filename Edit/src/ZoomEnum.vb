' Lists zoom percentages from 200 down to 10 in steps of ten, plus 25 as Quarter, stored as
' UInteger.
Option Strict On
Option Explicit On
Option Infer Off

Public Enum ZoomEnum As UInteger
    Twice = 200
    _190 = 190
    _180 = 180
    _170 = 170
    _160 = 160
    OneAndAHalf = 150
    _140 = 140
    _130 = 130
    _120 = 120
    _110 = 110
    Full = 100
    _90 = 90
    _80 = 80
    _70 = 70
    _60 = 60
    Half = 50
    _40 = 40
    _30 = 30
    Quarter = 25
    _20 = 20
    _10 = 10
End Enum
