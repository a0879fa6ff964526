Option Strict Off
Option Explicit On
Imports ISH.Serialize
Imports ISH.XMLStructure
Imports ISH.ISH2DEngine
Imports ISH.PlugInLib
Imports ISH.BLL
Imports ISH.ISHObjectLibrary
Imports ISH.ISHCollections
Imports ISH.ISH2DEngine.ISHGraphObjects
