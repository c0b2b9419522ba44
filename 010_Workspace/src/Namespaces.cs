// Namespaces that the Workspace files import but take nothing from.
namespace Utils { }
namespace VCustControls { }
namespace Primitive3DSurfaceExtensions { }
