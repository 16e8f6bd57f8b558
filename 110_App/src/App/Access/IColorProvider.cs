/*
 * Maps a Candidate to five role colors, one method per role, each returning a
 * System.Drawing.Color.
 */
using System.Drawing;

namespace App.Access
{
    public interface IColorProvider
    {
        Color Primary(Candidate candidate);

        Color Secondary(Candidate candidate);

        Color Accent(Candidate candidate);

        Color Background(Candidate candidate);

        Color Foreground(Candidate candidate);
    }
}
