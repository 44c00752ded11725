// Namespace that core/ipw61e0.cs and core/ipw61av.cs import; none of its members is used.
namespace melrania {
}
