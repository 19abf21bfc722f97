BEGIN TOOL.T MM
T    NAME        L       R      TYP CUR.TIME DOC
1    BOHRER_5    50.5    2.5    5   0        Bohrer fuer Stahl
2    FRAESER_10  75      5      12  1.5      Schaftfraeser HSS
3    GEWINDE_M6  40      3      9   0        Gewindebohrer M6
[END]
