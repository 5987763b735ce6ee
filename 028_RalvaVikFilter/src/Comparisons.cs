/*
 * Names the twelve comparison operators a filter leaf can apply; the parser maps operator strings
 * onto these values, with Equal fixed at zero.
 */
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;

namespace RalvaVik.Filter
{
    internal enum Comparisons
    {
        Equal = 0,
        NotEqual ,
        GreaterThan,
        GreaterThanOrEqual ,
        LessThan,
        LessThanOrEqual ,
        StringLike,
        StringNotLike,
        StringContains,
        StringNotContains,
        StringBeginsWith,
        StringEndsWith
    }
}
