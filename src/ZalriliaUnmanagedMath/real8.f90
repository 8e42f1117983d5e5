! ZalriliaUnmanagedMath, real(8) (Double) routines for MatrixDouble and VectorDouble.
! Arrays arrive row-major: an R x C array is declared here as a(C, R). Element-wise routines
! treat every array as rows*cols values in a row.

! C = A + B
subroutine r8add(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) + b(1:rows*cols)
end subroutine r8add

! C = A - B
subroutine r8subtract(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) - b(1:rows*cols)
end subroutine r8subtract

! C = A * B, element by element
subroutine r8multiplyterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) * b(1:rows*cols)
end subroutine r8multiplyterm

! C = A / B, element by element
subroutine r8divideterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) / b(1:rows*cols)
end subroutine r8divideterm

! C (m x n) = A (m x k) times B (k x n); C may be the same array as A or B.
subroutine r8multiply(a, b, m, k, n, c)
    implicit none
    integer :: m, k, n
    real(8) :: a(k, m), b(n, k), c(n, m)
    real(8), allocatable :: t(:, :)
    allocate(t(n, m))
    t = matmul(b, a)
    c = t
end subroutine r8multiply

! A = A * s
subroutine r8scale(a, rows, cols, s)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), s
    a(1:rows*cols) = a(1:rows*cols) * s
end subroutine r8scale

! A = A + o
subroutine r8offset(a, rows, cols, o)
    implicit none
    integer :: rows, cols
    real(8) :: a(*), o
    a(1:rows*cols) = a(1:rows*cols) + o
end subroutine r8offset

! Square n x n, transposed in place.
subroutine r8transpose(a, n)
    implicit none
    integer :: n
    real(8) :: a(n, n)
    a = transpose(a)
end subroutine r8transpose

! Out (cols x rows) = transpose of A (rows x cols).
subroutine r8recttranspose(a, rows, cols, out)
    implicit none
    integer :: rows, cols
    real(8) :: a(cols, rows), out(rows, cols)
    out = transpose(a)
end subroutine r8recttranspose

! Gauss-Jordan inversion with partial pivoting. Returns 0, or the step k whose pivot is zero
! (the matrix is singular), leaving A as it was.
integer function r8invert(a, n)
    implicit none
    integer :: n
    real(8) :: a(n, n)
    real(8), allocatable :: w(:, :), inv(:, :), row(:)
    real(8) :: tolerance, factor
    integer :: i, k, p
    r8invert = 0
    if (n < 1) return
    allocate(w(n, n), inv(n, n), row(n))
    w = a
    inv = 0
    do i = 1, n
        inv(i, i) = 1
    end do
    tolerance = n * epsilon(1.0_8) * maxval(abs(w))
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (abs(w(p, k)) <= tolerance) then
            r8invert = k
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            row = inv(k, :); inv(k, :) = inv(p, :); inv(p, :) = row
        end if
        factor = w(k, k)
        w(k, :) = w(k, :) / factor
        inv(k, :) = inv(k, :) / factor
        do i = 1, n
            if (i /= k) then
                factor = w(i, k)
                w(i, :) = w(i, :) - factor * w(k, :)
                inv(i, :) = inv(i, :) - factor * inv(k, :)
            end if
        end do
    end do
    a = inv
end function r8invert

! Determinant by elimination with partial pivoting on a copy of A.
real(8) function r8detrmt(a, n)
    implicit none
    integer :: n
    real(8) :: a(n, n)
    real(8), allocatable :: w(:, :), row(:)
    integer :: i, k, p
    allocate(w(n, n), row(n))
    w = a
    r8detrmt = 1
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (w(p, k) == 0) then
            r8detrmt = 0
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            r8detrmt = -r8detrmt
        end if
        r8detrmt = r8detrmt * w(k, k)
        do i = k + 1, n
            w(i, k:n) = w(i, k:n) - w(i, k) / w(k, k) * w(k, k:n)
        end do
    end do
end function r8detrmt

! Mean of X(first..last), 1-based and inclusive; 0 for an empty range.
real(8) function r8average(x, first, last)
    implicit none
    integer :: first, last
    real(8) :: x(*)
    r8average = 0
    if (last >= first) r8average = sum(x(first:last)) / (last - first + 1)
end function r8average

! Smallest and largest of X(1..n).
subroutine r8minmax(x, n, mn, mx)
    implicit none
    integer :: n
    real(8) :: x(*), mn, mx
    if (n < 1) return
    mn = minval(x(1:n))
    mx = maxval(x(1:n))
end subroutine r8minmax
