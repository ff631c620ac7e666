' Rewrites UK traffic-engineering terms into US equivalents, but only while the application is
' rendering. This is the encode step of a string transform whose trim and normalise steps return
' the text unchanged. The rewrite is a fixed sequence of whole-word, case-sensitive
' regular-expression replacements, each applied in turn to the same string.
Imports System.Text.RegularExpressions
Imports App.Common

Namespace App.FileLoading
Friend Class TermTranslator
    Implements Localisation.IStringTransform

    Public Overridable Function Trim(text As String) As String Implements Localisation.IStringTransform.Trim
        Return text
    End Function

    Public Overridable Function Encode(text As String) As String Implements Localisation.IStringTransform.Encode

        ' Outside rendering the text comes back untouched. Each pattern is bounded by \b, so
        ' "Pelican" does not match inside "Pelicans". That is why singular and plural forms have
        ' separate rules. Lowercase variants are listed separately because matching is
        ' case-sensitive, so a form such as "JUNCTION" passes through unchanged.
        If AppState.IsRendering Then
            text = Regex.Replace(text, "\bPelican\b", "Signalled Pedestrian Crossing")
            text = Regex.Replace(text, "\bPelicans\b", "Signalled Pedestrian Crossings")
            text = Regex.Replace(text, "\bZebra\b", "Unsignalled Pedestrian Crossing")
            text = Regex.Replace(text, "\bZebras\b", "Unsignalled Pedestrian Crossings")

            text = Regex.Replace(text, "\bPuffin\b", "Adaptive Pedestrian Crossing")
            text = Regex.Replace(text, "\bPuffins\b", "Adaptive Pedestrian Crossings")

            text = Regex.Replace(text, "\bMotorway\b", "Interstate")
            text = Regex.Replace(text, "\bMotorways\b", "Interstates")

            text = Regex.Replace(text, "\bEnumerator\b", "Analyst")
            text = Regex.Replace(text, "\bEnumerators\b", "Analysts")

            ' Example: "Arm 2 joins the junction" becomes "Leg 2 joins the intersection" once the
            ' junction rules here and the arm rules below have run.
            text = Regex.Replace(text, "\bJunction\b", "Intersection")
            text = Regex.Replace(text, "\bJunctions\b", "Intersections")
            text = Regex.Replace(text, "\bjunction\b", "intersection")
            text = Regex.Replace(text, "\bjunctions\b", "intersections")

            text = Regex.Replace(text, "\bHeavy goods\b", "Trucks")
            text = Regex.Replace(text, "\bHeavy Vehicle\b", "Truck")
            text = Regex.Replace(text, "\bHeavy Vehicles\b", "Trucks")
            text = Regex.Replace(text, "\bheavy vehicle\b", "truck")
            text = Regex.Replace(text, "\bheavy vehicles\b", "trucks")
            ' HV matches only as a standalone word, so "HVs" is not matched here and is left for
            ' the next rule, which turns it into "Trucks".
            text = Regex.Replace(text, "\bHV\b", "Truck")
            text = Regex.Replace(text, "\bHVs\b", "Trucks")

            text = Regex.Replace(text, "\bGive-way\b", "Yield")
            text = Regex.Replace(text, "\bGive-ways\b", "Yields")
            text = Regex.Replace(text, "\bGives Way To\b", "Yields To")
            text = Regex.Replace(text, "\bgive-way\b", "yield")
            text = Regex.Replace(text, "\bgive-ways\b", "yields")

            text = Regex.Replace(text, "\bAmber\b", "Yellow")
            text = Regex.Replace(text, "\bAmbers\b", "Yellows")
            text = Regex.Replace(text, "\bamber\b", "yellow")
            text = Regex.Replace(text, "\bambers\b", "yellows")
            text = Regex.Replace(text, "\bgreen man\b", "walk")

            text = Regex.Replace(text, "\bPCU\b", "PCE")
            ' Acronyms are replaced only as whole upper-case words, and "RFC" becomes the
            ' three-word "V/C Ratio".
            text = Regex.Replace(text, "\bRFC\b", "V/C Ratio")
            text = Regex.Replace(text, "\bArm\b", "Leg")
            text = Regex.Replace(text, "\bArms\b", "Legs")
            text = Regex.Replace(text, "\barm\b", "leg")
            text = Regex.Replace(text, "\barms\b", "legs")
            text = Regex.Replace(text, "\bColour\b", "Color")
            text = Regex.Replace(text, "\bColours\b", "Colors")
            text = Regex.Replace(text, "\bcolour\b", "color")
            text = Regex.Replace(text, "\bcolours\b", "colors")

        End If
        Return text
    End Function

    Public Function Normalize(text As String) As String Implements Localisation.IStringTransform.Normalize
        Return text
    End Function

End Class
End Namespace
