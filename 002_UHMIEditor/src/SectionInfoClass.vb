''' <summary>
''' Holds descriptive strings for a section, and RackInfoClass adds a rack part number on top of it.
''' SystemInfoType keeps similar data plus a customer and an integer version as bare public fields
''' rather than properties.
''' </summary>
Public Class SectionInfoClass
   Private Id, Description, Engineer As String

   Public Overrides Function ToString() As String
      ' Only the id is shown, so a list shows a section by its id; until SectionID is set this
      ' returns Nothing.
      ToString = Id
   End Function

   Public Property SectionID() As String
      Get
         SectionID = Id
      End Get
      Set(ByVal Value As String)
         Id = Value
      End Set
   End Property

   Public Property SectionDesc() As String
      Get
         SectionDesc = Description
      End Get
      Set(ByVal Value As String)
         Description = Value
      End Set
   End Property

   Public Property SectionEngineer() As String
      Get
         SectionEngineer = Engineer
      End Get
      Set(ByVal Value As String)
         Engineer = Value
      End Set
   End Property
End Class



''' <summary>
''' Inherits SectionID, SectionDesc, SectionEngineer and the id-only ToString.
''' </summary>
Public Class RackInfoClass
   Inherits SectionInfoClass

   Private Rack_part As String

   Public Property RackPartnumber() As String
      Get
         RackPartnumber = Rack_part
      End Get
      Set(ByVal Value As String)
         Rack_part = Value
      End Set
   End Property
End Class

Public Class SystemInfoType
   Public Id As String
   Public Description As String
   Public Engineer As String
   Public Customer As String
   Public Version As Integer
End Class
