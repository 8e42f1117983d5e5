! ZalriliaUnmanagedMath, real(4) (Single) routines for MatrixSingle and VectorSingle.
! Arrays arrive row-major: an R x C array is declared here as a(C, R). Element-wise routines
! treat every array as rows*cols values in a row.

! C = A + B
subroutine r4add(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) + b(1:rows*cols)
end subroutine r4add

! C = A - B
subroutine r4subtract(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) - b(1:rows*cols)
end subroutine r4subtract

! C = A * B, element by element
subroutine r4multiplyterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) * b(1:rows*cols)
end subroutine r4multiplyterm

! C = A / B, element by element
subroutine r4divideterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) / b(1:rows*cols)
end subroutine r4divideterm

! C (m x n) = A (m x k) times B (k x n); C may be the same array as A or B.
subroutine r4multiply(a, b, m, k, n, c)
    implicit none
    integer :: m, k, n
    real(4) :: a(k, m), b(n, k), c(n, m)
    real(4), allocatable :: t(:, :)
    allocate(t(n, m))
    t = matmul(b, a)
    c = t
end subroutine r4multiply

! A = A * s
subroutine r4scale(a, rows, cols, s)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), s
    a(1:rows*cols) = a(1:rows*cols) * s
end subroutine r4scale

! A = A + o
subroutine r4offset(a, rows, cols, o)
    implicit none
    integer :: rows, cols
    real(4) :: a(*), o
    a(1:rows*cols) = a(1:rows*cols) + o
end subroutine r4offset

! Square n x n, transposed in place.
subroutine r4transpose(a, n)
    implicit none
    integer :: n
    real(4) :: a(n, n)
    a = transpose(a)
end subroutine r4transpose

! Out (cols x rows) = transpose of A (rows x cols).
subroutine r4recttranspose(a, rows, cols, out)
    implicit none
    integer :: rows, cols
    real(4) :: a(cols, rows), out(rows, cols)
    out = transpose(a)
end subroutine r4recttranspose

! Gauss-Jordan inversion with partial pivoting. Returns 0, or the step k whose pivot is zero
! (the matrix is singular), leaving A as it was.
integer function r4invert(a, n)
    implicit none
    integer :: n
    real(4) :: a(n, n)
    real(4), allocatable :: w(:, :), inv(:, :), row(:)
    real(4) :: tolerance, factor
    integer :: i, k, p
    r4invert = 0
    if (n < 1) return
    allocate(w(n, n), inv(n, n), row(n))
    w = a
    inv = 0
    do i = 1, n
        inv(i, i) = 1
    end do
    tolerance = n * epsilon(1.0_4) * maxval(abs(w))
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (abs(w(p, k)) <= tolerance) then
            r4invert = k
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
end function r4invert

! Determinant by elimination with partial pivoting on a copy of A.
real(4) function r4detrmt(a, n)
    implicit none
    integer :: n
    real(4) :: a(n, n)
    real(4), allocatable :: w(:, :), row(:)
    integer :: i, k, p
    allocate(w(n, n), row(n))
    w = a
    r4detrmt = 1
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (w(p, k) == 0) then
            r4detrmt = 0
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            r4detrmt = -r4detrmt
        end if
        r4detrmt = r4detrmt * w(k, k)
        do i = k + 1, n
            w(i, k:n) = w(i, k:n) - w(i, k) / w(k, k) * w(k, k:n)
        end do
    end do
end function r4detrmt

! Mean of X(first..last), 1-based and inclusive; 0 for an empty range.
real(4) function r4average(x, first, last)
    implicit none
    integer :: first, last
    real(4) :: x(*)
    r4average = 0
    if (last >= first) r4average = sum(x(first:last)) / (last - first + 1)
end function r4average

! Smallest and largest of X(1..n).
subroutine r4minmax(x, n, mn, mx)
    implicit none
    integer :: n
    real(4) :: x(*), mn, mx
    if (n < 1) return
    mn = minval(x(1:n))
    mx = maxval(x(1:n))
end subroutine r4minmax
