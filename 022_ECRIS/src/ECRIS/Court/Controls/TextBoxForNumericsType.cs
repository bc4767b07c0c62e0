/*
 * Selects which client validation call TextBoxForNumerics attaches at pre-render.
 */
using System;

namespace ECRIS.Court.Controls
{
    public enum TextBoxForNumericsType
    {
        Numerics,
        Decimal,
        Short,
        Long
    }
}
