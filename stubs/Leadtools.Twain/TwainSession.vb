' Stand-in for the LEADTOOLS TWAIN assembly (Leadtools.Twain), which no package registry serves.
' TWAIN talks to scanners, which are not rebuilt here: the one caller (part 005) only declares a
' session, so this plain stand-in has no members.

Public Class TwainSession
End Class
