''' <summary>
''' Values run from Unknow = 0 in declaration order, so add new members only at the end to keep the
''' numbers.
''' </summary>
Public Enum TFunctionTypes
  'With Renew DataStructure, must be new updated to c++ code

  Unknow

  Pan

  Tilt

  Red

  Green

  Blue

  Cyan

  Magenta

  Yellow

  Index

  Rotate

  Funct

  Dimmer

  Shutter

  Iris

  Zoom

  Frost

  Focus

  OnOff

  Power

  Valve

  Bypass

  Supply

  Speed

  White

  Amber

  CamScene

  Pattern

  PatSpeed

  WheelSlot

  Video

  Fire

  Laser

  Prism

  PrismRotation

  xPan

  xTilt

End Enum
