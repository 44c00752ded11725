''' <summary>
''' The voice a run of text is spoken with by the multi-speaker: one per script, cfg_Voice for the
''' configured voice, NOT_SET for text without a script of its own.
''' </summary>
Public Enum MultiSpeakerPreset
    NOT_SET = -1
    cfg_Voice = 0
    WESTERN
    GREEK
    ARABIC
    HEBREW
    RUSSIAN
End Enum
