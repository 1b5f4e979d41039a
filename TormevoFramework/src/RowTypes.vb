''' <summary>
''' Row kinds, valued 0 to 8: header, three section header levels, content, three section footer
''' levels, footer.
''' </summary>
Public Enum RowTypes

    Header = 0
    SectionHeader1 = 1
    SectionHeader2 = 2
    SectionHeader3 = 3
    Content = 4
    SectionFooter1 = 5
    SectionFooter2 = 6
    SectionFooter3 = 7
    Footer = 8

End Enum
