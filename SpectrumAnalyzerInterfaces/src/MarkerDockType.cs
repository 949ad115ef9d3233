/// <summary>
/// Two docking positions, right or bottom, for marker display.
/// </summary>
public enum MarkerDockType {
    Right,
    Bottom
}
