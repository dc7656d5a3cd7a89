' Declares a friend interface that currently has no members.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Windows.Forms


Friend Interface IScreenUnitConverter
End Interface
