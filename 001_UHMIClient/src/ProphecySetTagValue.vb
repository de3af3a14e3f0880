Partial Class Prophecy
#Region "Interface Classes"
  Partial Private Class ProphecySetTagValue

  End Class
#End Region

End Class
