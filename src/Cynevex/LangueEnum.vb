' Langues de l'interface ; la valeur est l'indice du texte dans chaque réglage de textes (My.Settings)
Public Enum LangueEnum
    Francais
    Anglais
    Allemand
End Enum
