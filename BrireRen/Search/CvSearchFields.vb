Namespace Search
''' <summary>
''' Represents the list of search fields used by a search query.
''' </summary>
Friend Enum CvSearchFields
  ''' <summary>
  ''' The values are powers of two so fields combine with Or; Title Or Tag is 65.
  ''' </summary>
  Title = 1
  ChapterTitle = 2
  ResourceTitle = 4
  Description = 8
  Subtitle = 16
  Series = 32
  Tag = 64
End Enum
End Namespace
